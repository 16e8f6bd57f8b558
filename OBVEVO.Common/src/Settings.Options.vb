''' <summary>
''' The user's options. Each is kept in settings.config under its own name and read back with the
''' default given here while the file holds none; the options dialog and the forms write them and
''' Save puts them in the file.
''' </summary>
Partial Public Class Settings

    Public Property AAdvGraphicView As Boolean
        Get
            Return GetBoolean("AAdvGraphicView", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AAdvGraphicView", value)
        End Set
    End Property

    Public Property ACheckMsgPerDay As Boolean
        Get
            Return GetBoolean("ACheckMsgPerDay", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ACheckMsgPerDay", value)
        End Set
    End Property

    Public Property AConsiderTransferAccountTransactionsInTotalSum As Boolean
        Get
            Return GetBoolean("AConsiderTransferAccountTransactionsInTotalSum", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AConsiderTransferAccountTransactionsInTotalSum", value)
        End Set
    End Property

    Public Property AGenerateDocsInHtml As Boolean
        Get
            Return GetBoolean("AGenerateDocsInHtml", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AGenerateDocsInHtml", value)
        End Set
    End Property

    Public Property AGroupAccountCategory As Boolean
        Get
            Return GetBoolean("AGroupAccountCategory", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AGroupAccountCategory", value)
        End Set
    End Property

    Public Property AGroupAward As Boolean
        Get
            Return GetBoolean("AGroupAward", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AGroupAward", value)
        End Set
    End Property

    Public Property AGroupCreditorCurClaim As Boolean
        Get
            Return GetBoolean("AGroupCreditorCurClaim", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AGroupCreditorCurClaim", value)
        End Set
    End Property

    Public Property AGroupObjectsKM As Boolean
        Get
            Return GetBoolean("AGroupObjectsKM", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AGroupObjectsKM", value)
        End Set
    End Property

    Public Property AIntegrationPEP As Boolean
        Get
            Return GetBoolean("AIntegrationPEP", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AIntegrationPEP", value)
        End Set
    End Property

    Public Property AIsAutoLogin As Boolean
        Get
            Return GetBoolean("AIsAutoLogin", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AIsAutoLogin", value)
        End Set
    End Property

    Public Property AIsExpandMassa As Boolean
        Get
            Return GetBoolean("AIsExpandMassa", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AIsExpandMassa", value)
        End Set
    End Property

    Public Property AIsUnitThousand As Boolean
        Get
            Return GetBoolean("AIsUnitThousand", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AIsUnitThousand", value)
        End Set
    End Property

    Public Property AIsUnitThousandPhysical As Boolean
        Get
            Return GetBoolean("AIsUnitThousandPhysical", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AIsUnitThousandPhysical", value)
        End Set
    End Property

    Public Property AManagerProcedureShowClosed As Boolean
        Get
            Return GetBoolean("AManagerProcedureShowClosed", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AManagerProcedureShowClosed", value)
        End Set
    End Property

    Public Property AManagerTaskOpened As Boolean
        Get
            Return GetBoolean("AManagerTaskOpened", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AManagerTaskOpened", value)
        End Set
    End Property

    Public Property AOrderByAccountTrans As Boolean
        Get
            Return GetBoolean("AOrderByAccountTrans", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AOrderByAccountTrans", value)
        End Set
    End Property

    Public Property AOrderByCategoryAccountTrans As Boolean
        Get
            Return GetBoolean("AOrderByCategoryAccountTrans", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AOrderByCategoryAccountTrans", value)
        End Set
    End Property

    Public Property APrintSecretary As Boolean
        Get
            Return GetBoolean("APrintSecretary", False)
        End Get
        Set(value As Boolean)
            SetBoolean("APrintSecretary", value)
        End Set
    End Property

    Public Property ARegisterFromDatamart As Boolean
        Get
            Return GetBoolean("ARegisterFromDatamart", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ARegisterFromDatamart", value)
        End Set
    End Property

    Public Property ARegisterFromElrolor As Boolean
        Get
            Return GetBoolean("ARegisterFromElrolor", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ARegisterFromElrolor", value)
        End Set
    End Property

    Public Property ARegisterFromGaltenor As Boolean
        Get
            Return GetBoolean("ARegisterFromGaltenor", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ARegisterFromGaltenor", value)
        End Set
    End Property

    Public Property ARegistryBShowArch As Boolean
        Get
            Return GetBoolean("ARegistryBShowArch", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ARegistryBShowArch", value)
        End Set
    End Property

    Public Property ARegistryOff As Boolean
        Get
            Return GetBoolean("ARegistryOff", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ARegistryOff", value)
        End Set
    End Property

    Public Property ASaveLog As Boolean
        Get
            Return GetBoolean("ASaveLog", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ASaveLog", value)
        End Set
    End Property

    Public Property ASearchInLookupOnAnalytics As Boolean
        Get
            Return GetBoolean("ASearchInLookupOnAnalytics", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ASearchInLookupOnAnalytics", value)
        End Set
    End Property

    Public Property ASearchProceduresFromStrBegin As Boolean
        Get
            Return GetBoolean("ASearchProceduresFromStrBegin", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ASearchProceduresFromStrBegin", value)
        End Set
    End Property

    Public Property AShowCreditorPercentsInBulletins As Boolean
        Get
            Return GetBoolean("AShowCreditorPercentsInBulletins", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AShowCreditorPercentsInBulletins", value)
        End Set
    End Property

    Public Property AShowInitialSaldo As Boolean
        Get
            Return GetBoolean("AShowInitialSaldo", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AShowInitialSaldo", value)
        End Set
    End Property

    Public Property AShowManagerTaskPanel As Boolean
        Get
            Return GetBoolean("AShowManagerTaskPanel", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AShowManagerTaskPanel", value)
        End Set
    End Property

    Public Property AShowProcedureContinueHistory As Boolean
        Get
            Return GetBoolean("AShowProcedureContinueHistory", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AShowProcedureContinueHistory", value)
        End Set
    End Property

    Public Property ASomeContactInPackage As Boolean
        Get
            Return GetBoolean("ASomeContactInPackage", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ASomeContactInPackage", value)
        End Set
    End Property

    Public Property ATypicalManagerReportFormRD As Boolean
        Get
            Return GetBoolean("ATypicalManagerReportFormRD", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ATypicalManagerReportFormRD", value)
        End Set
    End Property

    Public Property ATypicalManagerReportFormRI As Boolean
        Get
            Return GetBoolean("ATypicalManagerReportFormRI", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ATypicalManagerReportFormRI", value)
        End Set
    End Property

    Public Property AUseIE As Boolean
        Get
            Return GetBoolean("AUseIE", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AUseIE", value)
        End Set
    End Property

    Public Property AUseMorpher As Boolean
        Get
            Return GetBoolean("AUseMorpher", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AUseMorpher", value)
        End Set
    End Property

    Public Property AUseOtherProgramForDoc As Boolean
        Get
            Return GetBoolean("AUseOtherProgramForDoc", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AUseOtherProgramForDoc", value)
        End Set
    End Property

    Public Property AUseProxy As Boolean
        Get
            Return GetBoolean("AUseProxy", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AUseProxy", value)
        End Set
    End Property

    Public Property AVAT As Boolean
        Get
            Return GetBoolean("AVAT", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AVAT", value)
        End Set
    End Property

    Public Property AdvancedQueue1 As Boolean
        Get
            Return GetBoolean("AdvancedQueue1", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AdvancedQueue1", value)
        End Set
    End Property

    Public Property AdvancedQueue2 As Boolean
        Get
            Return GetBoolean("AdvancedQueue2", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AdvancedQueue2", value)
        End Set
    End Property

    Public Property AdvancedQueue3 As Boolean
        Get
            Return GetBoolean("AdvancedQueue3", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AdvancedQueue3", value)
        End Set
    End Property

    Public Property AdvancedQueue4 As Boolean
        Get
            Return GetBoolean("AdvancedQueue4", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AdvancedQueue4", value)
        End Set
    End Property

    Public Property AdvancedVU As Boolean
        Get
            Return GetBoolean("AdvancedVU", False)
        End Get
        Set(value As Boolean)
            SetBoolean("AdvancedVU", value)
        End Set
    End Property

    Public Property DashesInTablesReportAuIfEmpty As Boolean
        Get
            Return GetBoolean("DashesInTablesReportAuIfEmpty", False)
        End Get
        Set(value As Boolean)
            SetBoolean("DashesInTablesReportAuIfEmpty", value)
        End Set
    End Property

    Public Property DoNotShowCreditorsNotificationListWillNotSaved As Boolean
        Get
            Return GetBoolean("DoNotShowCreditorsNotificationListWillNotSaved", False)
        End Get
        Set(value As Boolean)
            SetBoolean("DoNotShowCreditorsNotificationListWillNotSaved", value)
        End Set
    End Property

    Public Property DoNotShowEfrsbMessageSettingsInfo As Boolean
        Get
            Return GetBoolean("DoNotShowEfrsbMessageSettingsInfo", False)
        End Get
        Set(value As Boolean)
            SetBoolean("DoNotShowEfrsbMessageSettingsInfo", value)
        End Set
    End Property

    Public Property DoNotShowMessageAboutCountryInRegistry As Boolean
        Get
            Return GetBoolean("DoNotShowMessageAboutCountryInRegistry", False)
        End Get
        Set(value As Boolean)
            SetBoolean("DoNotShowMessageAboutCountryInRegistry", value)
        End Set
    End Property

    Public Property DoNotShowMessageAboutCountryInRegistryBuilding As Boolean
        Get
            Return GetBoolean("DoNotShowMessageAboutCountryInRegistryBuilding", False)
        End Get
        Set(value As Boolean)
            SetBoolean("DoNotShowMessageAboutCountryInRegistryBuilding", value)
        End Set
    End Property

    Public Property DoNotShowNotFoundRosreestrForNewMeeting As Boolean
        Get
            Return GetBoolean("DoNotShowNotFoundRosreestrForNewMeeting", False)
        End Get
        Set(value As Boolean)
            SetBoolean("DoNotShowNotFoundRosreestrForNewMeeting", value)
        End Set
    End Property

    Public Property DoNotShowOwnerInfoWillClear As Boolean
        Get
            Return GetBoolean("DoNotShowOwnerInfoWillClear", False)
        End Get
        Set(value As Boolean)
            SetBoolean("DoNotShowOwnerInfoWillClear", value)
        End Set
    End Property

    Public Property EVRONO As Boolean
        Get
            Return GetBoolean("EVRONO", False)
        End Get
        Set(value As Boolean)
            SetBoolean("EVRONO", value)
        End Set
    End Property

    Public Property EnableRecordCountCheckInExportExcel As Boolean
        Get
            Return GetBoolean("EnableRecordCountCheckInExportExcel", False)
        End Get
        Set(value As Boolean)
            SetBoolean("EnableRecordCountCheckInExportExcel", value)
        End Set
    End Property

    Public Property IgnoreMaintenanceCheck As Boolean
        Get
            Return GetBoolean("IgnoreMaintenanceCheck", False)
        End Get
        Set(value As Boolean)
            SetBoolean("IgnoreMaintenanceCheck", value)
        End Set
    End Property

    Public Property IsUseFakeDataForDemonstrate As Boolean
        Get
            Return GetBoolean("IsUseFakeDataForDemonstrate", False)
        End Get
        Set(value As Boolean)
            SetBoolean("IsUseFakeDataForDemonstrate", value)
        End Set
    End Property

    Public Property MassReportSaveTemplates As Boolean
        Get
            Return GetBoolean("MassReportSaveTemplates", False)
        End Get
        Set(value As Boolean)
            SetBoolean("MassReportSaveTemplates", value)
        End Set
    End Property

    Public Property OldDocumentGenerationWithDocumentArchive As Boolean
        Get
            Return GetBoolean("OldDocumentGenerationWithDocumentArchive", False)
        End Get
        Set(value As Boolean)
            SetBoolean("OldDocumentGenerationWithDocumentArchive", value)
        End Set
    End Property

    Public Property SaveDocumentInDocumentArchive As Boolean
        Get
            Return GetBoolean("SaveDocumentInDocumentArchive", False)
        End Get
        Set(value As Boolean)
            SetBoolean("SaveDocumentInDocumentArchive", value)
        End Set
    End Property

    Public Property ShowBackgroundTasksConsole As Boolean
        Get
            Return GetBoolean("ShowBackgroundTasksConsole", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowBackgroundTasksConsole", value)
        End Set
    End Property

    Public Property ShowButtonForOldPreviewReportAU As Boolean
        Get
            Return GetBoolean("ShowButtonForOldPreviewReportAU", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowButtonForOldPreviewReportAU", value)
        End Set
    End Property

    Public Property ShowOldAuctionSection As Boolean
        Get
            Return GetBoolean("ShowOldAuctionSection", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowOldAuctionSection", value)
        End Set
    End Property

    Public Property ShowPrepareDataForPreviewButton As Boolean
        Get
            Return GetBoolean("ShowPrepareDataForPreviewButton", False)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowPrepareDataForPreviewButton", value)
        End Set
    End Property

    Public Property SkipDeleteTempProcedureDataOnRegistration As Boolean
        Get
            Return GetBoolean("SkipDeleteTempProcedureDataOnRegistration", False)
        End Get
        Set(value As Boolean)
            SetBoolean("SkipDeleteTempProcedureDataOnRegistration", value)
        End Set
    End Property

    Public Property TakeSoldPrice As Boolean
        Get
            Return GetBoolean("TakeSoldPrice", False)
        End Get
        Set(value As Boolean)
            SetBoolean("TakeSoldPrice", value)
        End Set
    End Property

    Public Property UseOldPacketRequest As Boolean
        Get
            Return GetBoolean("UseOldPacketRequest", False)
        End Get
        Set(value As Boolean)
            SetBoolean("UseOldPacketRequest", value)
        End Set
    End Property

    Public Property WriteOptimizationLog As Boolean
        Get
            Return GetBoolean("WriteOptimizationLog", False)
        End Get
        Set(value As Boolean)
            SetBoolean("WriteOptimizationLog", value)
        End Set
    End Property

    Public Property AAskBeforeExit As Boolean
        Get
            Return GetBoolean("AAskBeforeExit", True)
        End Get
        Set(value As Boolean)
            SetBoolean("AAskBeforeExit", value)
        End Set
    End Property

    Public Property ABackgroundDownloadUpdate As Boolean
        Get
            Return GetBoolean("ABackgroundDownloadUpdate", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ABackgroundDownloadUpdate", value)
        End Set
    End Property

    Public Property ACheckAmaNews As Boolean
        Get
            Return GetBoolean("ACheckAmaNews", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ACheckAmaNews", value)
        End Set
    End Property

    Public Property ACheckMessageAction As Boolean
        Get
            Return GetBoolean("ACheckMessageAction", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ACheckMessageAction", value)
        End Set
    End Property

    Public Property ANewPostAddressForm As Boolean
        Get
            Return GetBoolean("ANewPostAddressForm", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ANewPostAddressForm", value)
        End Set
    End Property

    Public Property AOrderByDateAccountTrans As Boolean
        Get
            Return GetBoolean("AOrderByDateAccountTrans", True)
        End Get
        Set(value As Boolean)
            SetBoolean("AOrderByDateAccountTrans", value)
        End Set
    End Property

    Public Property AShowPanel As Boolean
        Get
            Return GetBoolean("AShowPanel", True)
        End Get
        Set(value As Boolean)
            SetBoolean("AShowPanel", value)
        End Set
    End Property

    Public Property AShowTplPnl As Boolean
        Get
            Return GetBoolean("AShowTplPnl", True)
        End Get
        Set(value As Boolean)
            SetBoolean("AShowTplPnl", value)
        End Set
    End Property

    Public Property IsFirstOpenManagerTasks As Boolean
        Get
            Return GetBoolean("IsFirstOpenManagerTasks", True)
        End Get
        Set(value As Boolean)
            SetBoolean("IsFirstOpenManagerTasks", value)
        End Set
    End Property

    Public Property ShowInfoAboutOpenOutcomeFromCreditorClaimProps As Boolean
        Get
            Return GetBoolean("ShowInfoAboutOpenOutcomeFromCreditorClaimProps", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowInfoAboutOpenOutcomeFromCreditorClaimProps", value)
        End Set
    End Property

    Public Property ShowInfoAboutPassportInfoInGIBDD As Boolean
        Get
            Return GetBoolean("ShowInfoAboutPassportInfoInGIBDD", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowInfoAboutPassportInfoInGIBDD", value)
        End Set
    End Property

    Public Property ShowWarning410ManagerReportAboutClaimHistories As Boolean
        Get
            Return GetBoolean("ShowWarning410ManagerReportAboutClaimHistories", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowWarning410ManagerReportAboutClaimHistories", value)
        End Set
    End Property

    Public Property ShowWarning410RegistryCurrent As Boolean
        Get
            Return GetBoolean("ShowWarning410RegistryCurrent", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowWarning410RegistryCurrent", value)
        End Set
    End Property

    Public Property ShowWarningAboutCheckingDataReport As Boolean
        Get
            Return GetBoolean("ShowWarningAboutCheckingDataReport", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowWarningAboutCheckingDataReport", value)
        End Set
    End Property

    Public Property ShowWarningAboutInitialSaldo As Boolean
        Get
            Return GetBoolean("ShowWarningAboutInitialSaldo", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowWarningAboutInitialSaldo", value)
        End Set
    End Property

    Public Property ShowWarningAboutSubstitutionOfDataInTheApplication As Boolean
        Get
            Return GetBoolean("ShowWarningAboutSubstitutionOfDataInTheApplication", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowWarningAboutSubstitutionOfDataInTheApplication", value)
        End Set
    End Property

    Public Property ShowWarningAboutTransferSumsInManagerFinReport As Boolean
        Get
            Return GetBoolean("ShowWarningAboutTransferSumsInManagerFinReport", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowWarningAboutTransferSumsInManagerFinReport", value)
        End Set
    End Property

    Public Property ShowWarningAboutUnconfirmedTransactionsInManagerFinReport As Boolean
        Get
            Return GetBoolean("ShowWarningAboutUnconfirmedTransactionsInManagerFinReport", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowWarningAboutUnconfirmedTransactionsInManagerFinReport", value)
        End Set
    End Property

    Public Property ShowWarningFromManagerIO As Boolean
        Get
            Return GetBoolean("ShowWarningFromManagerIO", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ShowWarningFromManagerIO", value)
        End Set
    End Property

    Public Property ManReportKPShowActionReportSection As Boolean
        Get
            Return GetBoolean("ManReportKPShowActionReportSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportKPShowActionReportSection", value)
        End Set
    End Property

    Public Property ManReportKPShowCompleteMeetingsSection As Boolean
        Get
            Return GetBoolean("ManReportKPShowCompleteMeetingsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportKPShowCompleteMeetingsSection", value)
        End Set
    End Property

    Public Property ManReportKPShowCurrentClaimsSection As Boolean
        Get
            Return GetBoolean("ManReportKPShowCurrentClaimsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportKPShowCurrentClaimsSection", value)
        End Set
    End Property

    Public Property ManReportKPShowExceptionsFromKMSection As Boolean
        Get
            Return GetBoolean("ManReportKPShowExceptionsFromKMSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportKPShowExceptionsFromKMSection", value)
        End Set
    End Property

    Public Property ManReportKPShowMailsSection As Boolean
        Get
            Return GetBoolean("ManReportKPShowMailsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportKPShowMailsSection", value)
        End Set
    End Property

    Public Property ManReportKPShowOtherDataSection As Boolean
        Get
            Return GetBoolean("ManReportKPShowOtherDataSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportKPShowOtherDataSection", value)
        End Set
    End Property

    Public Property ManReportNShowActionReportSection As Boolean
        Get
            Return GetBoolean("ManReportNShowActionReportSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportNShowActionReportSection", value)
        End Set
    End Property

    Public Property ManReportNShowCompleteMeetingsSection As Boolean
        Get
            Return GetBoolean("ManReportNShowCompleteMeetingsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportNShowCompleteMeetingsSection", value)
        End Set
    End Property

    Public Property ManReportNShowCurrentClaimsSection As Boolean
        Get
            Return GetBoolean("ManReportNShowCurrentClaimsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportNShowCurrentClaimsSection", value)
        End Set
    End Property

    Public Property ManReportNShowExpenseSection As Boolean
        Get
            Return GetBoolean("ManReportNShowExpenseSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportNShowExpenseSection", value)
        End Set
    End Property

    Public Property ManReportNShowMailsSection As Boolean
        Get
            Return GetBoolean("ManReportNShowMailsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportNShowMailsSection", value)
        End Set
    End Property

    Public Property ManReportNShowOtherDataSection As Boolean
        Get
            Return GetBoolean("ManReportNShowOtherDataSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportNShowOtherDataSection", value)
        End Set
    End Property

    Public Property ManReportNShowSubsidiarySection As Boolean
        Get
            Return GetBoolean("ManReportNShowSubsidiarySection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportNShowSubsidiarySection", value)
        End Set
    End Property

    Public Property ManReportODShowActionReportSection As Boolean
        Get
            Return GetBoolean("ManReportODShowActionReportSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportODShowActionReportSection", value)
        End Set
    End Property

    Public Property ManReportODShowCompleteMeetingsSection As Boolean
        Get
            Return GetBoolean("ManReportODShowCompleteMeetingsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportODShowCompleteMeetingsSection", value)
        End Set
    End Property

    Public Property ManReportODShowCurrentClaimsSection As Boolean
        Get
            Return GetBoolean("ManReportODShowCurrentClaimsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportODShowCurrentClaimsSection", value)
        End Set
    End Property

    Public Property ManReportODShowExceptionsFromKMSection As Boolean
        Get
            Return GetBoolean("ManReportODShowExceptionsFromKMSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportODShowExceptionsFromKMSection", value)
        End Set
    End Property

    Public Property ManReportODShowMailsSection As Boolean
        Get
            Return GetBoolean("ManReportODShowMailsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportODShowMailsSection", value)
        End Set
    End Property

    Public Property ManReportODShowOtherDataSection As Boolean
        Get
            Return GetBoolean("ManReportODShowOtherDataSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportODShowOtherDataSection", value)
        End Set
    End Property

    Public Property ManReportRDShowActionReportSection As Boolean
        Get
            Return GetBoolean("ManReportRDShowActionReportSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRDShowActionReportSection", value)
        End Set
    End Property

    Public Property ManReportRDShowCompleteMeetingsSection As Boolean
        Get
            Return GetBoolean("ManReportRDShowCompleteMeetingsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRDShowCompleteMeetingsSection", value)
        End Set
    End Property

    Public Property ManReportRDShowCurrentClaimsSection As Boolean
        Get
            Return GetBoolean("ManReportRDShowCurrentClaimsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRDShowCurrentClaimsSection", value)
        End Set
    End Property

    Public Property ManReportRDShowExpenseSection As Boolean
        Get
            Return GetBoolean("ManReportRDShowExpenseSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRDShowExpenseSection", value)
        End Set
    End Property

    Public Property ManReportRDShowMailsSection As Boolean
        Get
            Return GetBoolean("ManReportRDShowMailsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRDShowMailsSection", value)
        End Set
    End Property

    Public Property ManReportRDShowMaritalStatusDebtor As Boolean
        Get
            Return GetBoolean("ManReportRDShowMaritalStatusDebtor", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRDShowMaritalStatusDebtor", value)
        End Set
    End Property

    Public Property ManReportRDShowOtherDataSection As Boolean
        Get
            Return GetBoolean("ManReportRDShowOtherDataSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRDShowOtherDataSection", value)
        End Set
    End Property

    Public Property ManReportRIShowActionReportSection As Boolean
        Get
            Return GetBoolean("ManReportRIShowActionReportSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRIShowActionReportSection", value)
        End Set
    End Property

    Public Property ManReportRIShowCashReceipts As Boolean
        Get
            Return GetBoolean("ManReportRIShowCashReceipts", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRIShowCashReceipts", value)
        End Set
    End Property

    Public Property ManReportRIShowCompleteMeetingsSection As Boolean
        Get
            Return GetBoolean("ManReportRIShowCompleteMeetingsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRIShowCompleteMeetingsSection", value)
        End Set
    End Property

    Public Property ManReportRIShowCostsOfProcedure As Boolean
        Get
            Return GetBoolean("ManReportRIShowCostsOfProcedure", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRIShowCostsOfProcedure", value)
        End Set
    End Property

    Public Property ManReportRIShowCurrentClaimsSection As Boolean
        Get
            Return GetBoolean("ManReportRIShowCurrentClaimsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRIShowCurrentClaimsSection", value)
        End Set
    End Property

    Public Property ManReportRIShowDebtorBankCards As Boolean
        Get
            Return GetBoolean("ManReportRIShowDebtorBankCards", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRIShowDebtorBankCards", value)
        End Set
    End Property

    Public Property ManReportRIShowExceptionsFromKMSection As Boolean
        Get
            Return GetBoolean("ManReportRIShowExceptionsFromKMSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRIShowExceptionsFromKMSection", value)
        End Set
    End Property

    Public Property ManReportRIShowLivingWageSection As Boolean
        Get
            Return GetBoolean("ManReportRIShowLivingWageSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRIShowLivingWageSection", value)
        End Set
    End Property

    Public Property ManReportRIShowMailsSection As Boolean
        Get
            Return GetBoolean("ManReportRIShowMailsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRIShowMailsSection", value)
        End Set
    End Property

    Public Property ManReportRIShowMaritalStatusDebtor As Boolean
        Get
            Return GetBoolean("ManReportRIShowMaritalStatusDebtor", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRIShowMaritalStatusDebtor", value)
        End Set
    End Property

    Public Property ManReportRIShowOtherDataSection As Boolean
        Get
            Return GetBoolean("ManReportRIShowOtherDataSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRIShowOtherDataSection", value)
        End Set
    End Property

    Public Property ManReportRIShowProcedureDuration As Boolean
        Get
            Return GetBoolean("ManReportRIShowProcedureDuration", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRIShowProcedureDuration", value)
        End Set
    End Property

    Public Property ManReportRIShowReceiptsToMainAccount As Boolean
        Get
            Return GetBoolean("ManReportRIShowReceiptsToMainAccount", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportRIShowReceiptsToMainAccount", value)
        End Set
    End Property

    Public Property ManReportUDShowActionReportSection As Boolean
        Get
            Return GetBoolean("ManReportUDShowActionReportSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportUDShowActionReportSection", value)
        End Set
    End Property

    Public Property ManReportUDShowCashReceipts As Boolean
        Get
            Return GetBoolean("ManReportUDShowCashReceipts", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportUDShowCashReceipts", value)
        End Set
    End Property

    Public Property ManReportUDShowCompleteMeetingsSection As Boolean
        Get
            Return GetBoolean("ManReportUDShowCompleteMeetingsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportUDShowCompleteMeetingsSection", value)
        End Set
    End Property

    Public Property ManReportUDShowCostsOfProcedure As Boolean
        Get
            Return GetBoolean("ManReportUDShowCostsOfProcedure", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportUDShowCostsOfProcedure", value)
        End Set
    End Property

    Public Property ManReportUDShowCurrentClaimsSection As Boolean
        Get
            Return GetBoolean("ManReportUDShowCurrentClaimsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportUDShowCurrentClaimsSection", value)
        End Set
    End Property

    Public Property ManReportUDShowDebtorBankCards As Boolean
        Get
            Return GetBoolean("ManReportUDShowDebtorBankCards", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportUDShowDebtorBankCards", value)
        End Set
    End Property

    Public Property ManReportUDShowExceptionsFromKMSection As Boolean
        Get
            Return GetBoolean("ManReportUDShowExceptionsFromKMSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportUDShowExceptionsFromKMSection", value)
        End Set
    End Property

    Public Property ManReportUDShowLivingWageSection As Boolean
        Get
            Return GetBoolean("ManReportUDShowLivingWageSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportUDShowLivingWageSection", value)
        End Set
    End Property

    Public Property ManReportUDShowMailsSection As Boolean
        Get
            Return GetBoolean("ManReportUDShowMailsSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportUDShowMailsSection", value)
        End Set
    End Property

    Public Property ManReportUDShowMaritalStatusDebtor As Boolean
        Get
            Return GetBoolean("ManReportUDShowMaritalStatusDebtor", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportUDShowMaritalStatusDebtor", value)
        End Set
    End Property

    Public Property ManReportUDShowOtherDataSection As Boolean
        Get
            Return GetBoolean("ManReportUDShowOtherDataSection", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportUDShowOtherDataSection", value)
        End Set
    End Property

    Public Property ManReportUDShowProcedureDuration As Boolean
        Get
            Return GetBoolean("ManReportUDShowProcedureDuration", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportUDShowProcedureDuration", value)
        End Set
    End Property

    Public Property ManReportUDShowReceiptsToMainAccount As Boolean
        Get
            Return GetBoolean("ManReportUDShowReceiptsToMainAccount", True)
        End Get
        Set(value As Boolean)
            SetBoolean("ManReportUDShowReceiptsToMainAccount", value)
        End Set
    End Property

    Public Property AAWHeight As Integer
        Get
            Return GetInteger("AAWHeight", 400)
        End Get
        Set(value As Integer)
            SetInteger("AAWHeight", value)
        End Set
    End Property

    Public Property AAWLeft As Integer
        Get
            Return GetInteger("AAWLeft", 0)
        End Get
        Set(value As Integer)
            SetInteger("AAWLeft", value)
        End Set
    End Property

    Public Property AAWTop As Integer
        Get
            Return GetInteger("AAWTop", 0)
        End Get
        Set(value As Integer)
            SetInteger("AAWTop", value)
        End Set
    End Property

    Public Property AAWWidth As Integer
        Get
            Return GetInteger("AAWWidth", 600)
        End Get
        Set(value As Integer)
            SetInteger("AAWWidth", value)
        End Set
    End Property

    Public Property AActionTplWindowHeight As Integer
        Get
            Return GetInteger("AActionTplWindowHeight", 600)
        End Get
        Set(value As Integer)
            SetInteger("AActionTplWindowHeight", value)
        End Set
    End Property

    Public Property AActionTplWindowWidth As Integer
        Get
            Return GetInteger("AActionTplWindowWidth", 800)
        End Get
        Set(value As Integer)
            SetInteger("AActionTplWindowWidth", value)
        End Set
    End Property

    Public Property ABudgetWindowHeight As Integer
        Get
            Return GetInteger("ABudgetWindowHeight", 600)
        End Get
        Set(value As Integer)
            SetInteger("ABudgetWindowHeight", value)
        End Set
    End Property

    Public Property ABudgetWindowWidth As Integer
        Get
            Return GetInteger("ABudgetWindowWidth", 800)
        End Get
        Set(value As Integer)
            SetInteger("ABudgetWindowWidth", value)
        End Set
    End Property

    Public Property ADocTplWindowHeight As Integer
        Get
            Return GetInteger("ADocTplWindowHeight", 600)
        End Get
        Set(value As Integer)
            SetInteger("ADocTplWindowHeight", value)
        End Set
    End Property

    Public Property ADocTplWindowWidth As Integer
        Get
            Return GetInteger("ADocTplWindowWidth", 800)
        End Get
        Set(value As Integer)
            SetInteger("ADocTplWindowWidth", value)
        End Set
    End Property

    Public Property AFontSize As Integer
        Get
            Return GetInteger("AFontSize", 12)
        End Get
        Set(value As Integer)
            SetInteger("AFontSize", value)
        End Set
    End Property

    Public Property ALeftTplPnlWidth As Integer
        Get
            Return GetInteger("ALeftTplPnlWidth", 250)
        End Get
        Set(value As Integer)
            SetInteger("ALeftTplPnlWidth", value)
        End Set
    End Property

    Public Property AManagerTaskPanelWidth As Integer
        Get
            Return GetInteger("AManagerTaskPanelWidth", 300)
        End Get
        Set(value As Integer)
            SetInteger("AManagerTaskPanelWidth", value)
        End Set
    End Property

    Public Property AManagerTaskPropsIndex As Integer
        Get
            Return GetInteger("AManagerTaskPropsIndex", -1)
        End Get
        Set(value As Integer)
            SetInteger("AManagerTaskPropsIndex", value)
        End Set
    End Property

    Public Property AMessageDays As Integer
        Get
            Return GetInteger("AMessageDays", 7)
        End Get
        Set(value As Integer)
            SetInteger("AMessageDays", value)
        End Set
    End Property

    Public Property AProxyPort As Integer
        Get
            Return GetInteger("AProxyPort", 8080)
        End Get
        Set(value As Integer)
            SetInteger("AProxyPort", value)
        End Set
    End Property

    Public Property ATplWindowHeight As Integer
        Get
            Return GetInteger("ATplWindowHeight", 600)
        End Get
        Set(value As Integer)
            SetInteger("ATplWindowHeight", value)
        End Set
    End Property

    Public Property ATplWindowLeft As Integer
        Get
            Return GetInteger("ATplWindowLeft", -1)
        End Get
        Set(value As Integer)
            SetInteger("ATplWindowLeft", value)
        End Set
    End Property

    Public Property ATplWindowTop As Integer
        Get
            Return GetInteger("ATplWindowTop", -1)
        End Get
        Set(value As Integer)
            SetInteger("ATplWindowTop", value)
        End Set
    End Property

    Public Property ATplWindowWidth As Integer
        Get
            Return GetInteger("ATplWindowWidth", 800)
        End Get
        Set(value As Integer)
            SetInteger("ATplWindowWidth", value)
        End Set
    End Property

    Public Property AWindowHeight As Integer
        Get
            Return GetInteger("AWindowHeight", 600)
        End Get
        Set(value As Integer)
            SetInteger("AWindowHeight", value)
        End Set
    End Property

    Public Property AWindowLeft As Integer
        Get
            Return GetInteger("AWindowLeft", 0)
        End Get
        Set(value As Integer)
            SetInteger("AWindowLeft", value)
        End Set
    End Property

    Public Property AWindowTop As Integer
        Get
            Return GetInteger("AWindowTop", 0)
        End Get
        Set(value As Integer)
            SetInteger("AWindowTop", value)
        End Set
    End Property

    Public Property AWindowWidth As Integer
        Get
            Return GetInteger("AWindowWidth", 800)
        End Get
        Set(value As Integer)
            SetInteger("AWindowWidth", value)
        End Set
    End Property

    Public Property MassReportDataSnapshotIntervalInMinutes As Integer
        Get
            Return GetInteger("MassReportDataSnapshotIntervalInMinutes", 0)
        End Get
        Set(value As Integer)
            SetInteger("MassReportDataSnapshotIntervalInMinutes", value)
        End Set
    End Property

    Public Property MessagesUpdateTime As Integer
        Get
            Return GetInteger("MessagesUpdateTime", 300)
        End Get
        Set(value As Integer)
            SetInteger("MessagesUpdateTime", value)
        End Set
    End Property

    Public Property TimeoutConnectionForLicense As Integer
        Get
            Return GetInteger("TimeoutConnectionForLicense", 30000)
        End Get
        Set(value As Integer)
            SetInteger("TimeoutConnectionForLicense", value)
        End Set
    End Property

    Public Property APageBottom As Double
        Get
            Return GetDouble("APageBottom", 2)
        End Get
        Set(value As Double)
            SetDouble("APageBottom", value)
        End Set
    End Property

    Public Property APageFooter As Double
        Get
            Return GetDouble("APageFooter", 1.25)
        End Get
        Set(value As Double)
            SetDouble("APageFooter", value)
        End Set
    End Property

    Public Property APageHeader As Double
        Get
            Return GetDouble("APageHeader", 1.25)
        End Get
        Set(value As Double)
            SetDouble("APageHeader", value)
        End Set
    End Property

    Public Property APageLeft As Double
        Get
            Return GetDouble("APageLeft", 3)
        End Get
        Set(value As Double)
            SetDouble("APageLeft", value)
        End Set
    End Property

    Public Property APageRight As Double
        Get
            Return GetDouble("APageRight", 1.5)
        End Get
        Set(value As Double)
            SetDouble("APageRight", value)
        End Set
    End Property

    Public Property APageTop As Double
        Get
            Return GetDouble("APageTop", 2)
        End Get
        Set(value As Double)
            SetDouble("APageTop", value)
        End Set
    End Property

    Public Property AParagraphMargin As Double
        Get
            Return GetDouble("AParagraphMargin", 1.25)
        End Get
        Set(value As Double)
            SetDouble("AParagraphMargin", value)
        End Set
    End Property

    Public Property ADordadorContract As String
        Get
            Return GetValue("ADordadorContract")
        End Get
        Set(value As String)
            SetValue("ADordadorContract", value)
        End Set
    End Property

    Public Property ADordadorLogin As String
        Get
            Return GetValue("ADordadorLogin")
        End Get
        Set(value As String)
            SetValue("ADordadorLogin", value)
        End Set
    End Property

    Public Property ADordadorPassword As String
        Get
            Return GetValue("ADordadorPassword")
        End Get
        Set(value As String)
            SetValue("ADordadorPassword", value)
        End Set
    End Property

    Public Property AFontFamily As String
        Get
            Return GetValue("AFontFamily", "Times New Roman")
        End Get
        Set(value As String)
            SetValue("AFontFamily", value)
        End Set
    End Property

    Public Property AImportSettingsPath As String
        Get
            Return GetValue("AImportSettingsPath")
        End Get
        Set(value As String)
            SetValue("AImportSettingsPath", value)
        End Set
    End Property

    Public Property ALastLogin As String
        Get
            Return GetValue("ALastLogin")
        End Get
        Set(value As String)
            SetValue("ALastLogin", value)
        End Set
    End Property

    Public Property ALastUserEmail As String
        Get
            Return GetValue("ALastUserEmail")
        End Get
        Set(value As String)
            SetValue("ALastUserEmail", value)
        End Set
    End Property

    Public Property AMailRegistryShippingPoint As String
        Get
            Return GetValue("AMailRegistryShippingPoint")
        End Get
        Set(value As String)
            SetValue("AMailRegistryShippingPoint", value)
        End Set
    End Property

    Public Property AMailRegistryTypeEnvelope As String
        Get
            Return GetValue("AMailRegistryTypeEnvelope")
        End Get
        Set(value As String)
            SetValue("AMailRegistryTypeEnvelope", value)
        End Set
    End Property

    Public Property AMailRegistryTypePayment As String
        Get
            Return GetValue("AMailRegistryTypePayment")
        End Get
        Set(value As String)
            SetValue("AMailRegistryTypePayment", value)
        End Set
    End Property

    Public Property AMonitoringProceduresTabsView As String
        Get
            Return GetValue("AMonitoringProceduresTabsView")
        End Get
        Set(value As String)
            SetValue("AMonitoringProceduresTabsView", value)
        End Set
    End Property

    Public Property AOtherProgramPath As String
        Get
            Return GetValue("AOtherProgramPath")
        End Get
        Set(value As String)
            SetValue("AOtherProgramPath", value)
        End Set
    End Property

    Public Property APasswdHash As String
        Get
            Return GetValue("APasswdHash")
        End Get
        Set(value As String)
            SetValue("APasswdHash", value)
        End Set
    End Property

    Public Property AProxyLogin As String
        Get
            Return GetValue("AProxyLogin")
        End Get
        Set(value As String)
            SetValue("AProxyLogin", value)
        End Set
    End Property

    Public Property AProxyPassword As String
        Get
            Return GetValue("AProxyPassword")
        End Get
        Set(value As String)
            SetValue("AProxyPassword", value)
        End Set
    End Property

    Public Property AProxyServer As String
        Get
            Return GetValue("AProxyServer")
        End Get
        Set(value As String)
            SetValue("AProxyServer", value)
        End Set
    End Property

    Public Property ARsitContract As String
        Get
            Return GetValue("ARsitContract")
        End Get
        Set(value As String)
            SetValue("ARsitContract", value)
        End Set
    End Property

    Public Property ARsitLogin As String
        Get
            Return GetValue("ARsitLogin")
        End Get
        Set(value As String)
            SetValue("ARsitLogin", value)
        End Set
    End Property

    Public Property ARsitPassword As String
        Get
            Return GetValue("ARsitPassword")
        End Get
        Set(value As String)
            SetValue("ARsitPassword", value)
        End Set
    End Property

    Public Property ASection As String
        Get
            Return GetValue("ASection")
        End Get
        Set(value As String)
            SetValue("ASection", value)
        End Set
    End Property

    Public Property ATplSection As String
        Get
            Return GetValue("ATplSection")
        End Get
        Set(value As String)
            SetValue("ATplSection", value)
        End Set
    End Property

    Public Property ALastDeptor As Guid
        Get
            Return GetGuid("ALastDeptor")
        End Get
        Set(value As Guid)
            SetValue("ALastDeptor", value.ToString())
        End Set
    End Property

    Public Property ALastManager As Guid
        Get
            Return GetGuid("ALastManager")
        End Get
        Set(value As Guid)
            SetValue("ALastManager", value.ToString())
        End Set
    End Property

    Public Property ALastProcedure As Guid
        Get
            Return GetGuid("ALastProcedure")
        End Get
        Set(value As Guid)
            SetValue("ALastProcedure", value.ToString())
        End Set
    End Property

    Public Property ALastTplProcedure As Guid
        Get
            Return GetGuid("ALastTplProcedure")
        End Get
        Set(value As Guid)
            SetValue("ALastTplProcedure", value.ToString())
        End Set
    End Property

    Public Property LastManagerRegister As Guid
        Get
            Return GetGuid("LastManagerRegister")
        End Get
        Set(value As Guid)
            SetValue("LastManagerRegister", value.ToString())
        End Set
    End Property

    Public Property ManagerReportDateTime As Date
        Get
            Return GetDate("ManagerReportDateTime", Date.MinValue)
        End Get
        Set(value As Date)
            SetDate("ManagerReportDateTime", value)
        End Set
    End Property

    Public Property NextMaintenanceRunDate As Date
        Get
            Return GetDate("NextMaintenanceRunDate", Date.MinValue)
        End Get
        Set(value As Date)
            SetDate("NextMaintenanceRunDate", value)
        End Set
    End Property
End Class
