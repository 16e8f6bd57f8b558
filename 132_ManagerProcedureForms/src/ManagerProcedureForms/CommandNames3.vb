' String constants used as command names. Each value is exactly the text of its own constant name,
' so a name and its key never drift apart. Because these are Const, their values are compiled into
' every assembly that uses them, so a changed value reaches a caller only after that caller is
' rebuilt. Renaming a string also breaks any lookup still using the old text.
Namespace ManagerProcedureForms
Public NotInheritable Class CommandNames3
    ''' <summary>
    ''' These keys cover the procedure list: refreshing, filling, and the change and selection of a
    ''' procedure from the registry or from state.
    ''' </summary>
    Public Const RefreshProcedureList As String = "RefreshProcedureList"
    Public Const FillProcedureList As String = "FillProcedureList"
    Public Const FillManagerProperties As String = "FillManagerProperties"
    Public Const ProcedureChanging As String = "ProcedureChanging"
    Public Const SelectProcedureFromRegistry As String = "SelectProcedureFromRegistry"
    Public Const SelectProcedureFromState As String = "SelectProcedureFromState"
    ''' <summary>
    ''' These keys cover creating and updating the section and action menus.
    ''' </summary>
    Public Const CreateSectionMenu As String = "CreateSectionMenu"
    Public Const UpdateSectionMenu As String = "UpdateSectionMenu"
    Public Const UpdateActionMenu As String = "UpdateActionMenu"
    Public Const ManagerSettings As String = "ManagerSettings"
    ''' <summary>
    ''' The left panel has separate show and hide keys rather than a single toggle.
    ''' </summary>
    Public Const ShowLeftPanel As String = "ShowLeftPanel"
    Public Const HideLeftPanel As String = "HideLeftPanel"
    ''' <summary>
    ''' This is the key for the proxy check command.
    ''' </summary>
    Public Const CheckProxy As String = "CheckProxy"
    ''' <summary>
    ''' The keys with the File prefix cover logout, database administration and maintenance, and
    ''' exit.
    ''' </summary>
    Public Const FileLogout As String = "FileLogout"
    Public Const FileDbAdmin As String = "FileDbAdmin"
    Public Const FileDbAdminMaintenance As String = "FileDbAdminMaintenance"
    Public Const FileExit As String = "FileExit"
    ''' <summary>
    ''' This key is the only one here whose value ends in "Command", apart from ImportFrom1CCommand;
    ''' the text must still match exactly.
    ''' </summary>
    Public Const ShowManagerReportPreviewCommand As String = "ShowManagerReportPreviewCommand"
    ''' <summary>
    ''' These keys cover the manager task list panel: show, expand, collapse, close and update, plus
    ''' closing the task properties panel.
    ''' </summary>
    Public Const ServiceShowTaskListPanel As String = "ServiceShowTaskListPanel"
    Public Const ExpandManagerTaskListPanel As String = "ExpandManagerTaskListPanel"
    Public Const CollapseManagerTaskListPanel As String = "CollapseManagerTaskListPanel"
    Public Const ServiceCloseManagerTaskPanel As String = "ServiceCloseManagerTaskPanel"
    Public Const ServiceCloseManagerTaskPropsPanel As String = "ServiceCloseManagerTaskPropsPanel"
    Public Const ServiceUpdateManagerTaskPanel As String = "ServiceUpdateManagerTaskPanel"
    ''' <summary>
    ''' These keys open service tools by name: the file explorer, instruction, statute, calendar and
    ''' calculator.
    ''' </summary>
    Public Const ServiceFileExplorer As String = "ServiceFileExplorer"
    Public Const ServiceInstruction As String = "ServiceInstruction"
    Public Const ServiceStatute As String = "ServiceStatute"
    Public Const ServiceCalendar As String = "ServiceCalendar"
    Public Const ServiceCalculator As String = "ServiceCalculator"
    ''' <summary>
    ''' These are the export keys. ServiceExportReportXML and ServiceExportReportXMLN differ only by
    ''' a trailing letter, so take care when editing either one.
    ''' </summary>
    Public Const ServiceExportContact As String = "ServiceExportContact"
    Public Const ServiceExportProcedure As String = "ServiceExportProcedure"
    Public Const ServiceExportReportXML As String = "ServiceExportReportXML"
    Public Const ServiceExportReportXMLN As String = "ServiceExportReportXMLN"
    ''' <summary>
    ''' These are the import keys, covering assets, creditors, the 1C imports and the bank
    ''' statement.
    ''' </summary>
    Public Const ServiceImportAssets As String = "ServiceImportAssets"
    Public Const ServiceImportCreditorExcel As String = "ServiceImportCreditorExcel"
    Public Const AccountTransaction1CImport As String = "AccountTransaction1CImport"
    Public Const Contact1CImport As String = "Contact1CImport"
    Public Const Km1CImport As String = "Km1CImport"
    Public Const ImportFrom1CCommand As String = "ImportFrom1CCommand"
    Public Const ImportBankStatement As String = "ImportBankStatement"
    Public Const ServicePrepareReport As String = "ServicePrepareReport"
    ''' <summary>
    ''' The auction keys come as an export and import pair.
    ''' </summary>
    Public Const ServiceExportToAuction As String = "ServiceExportToAuction"
    Public Const ServiceImportFromAuction As String = "ServiceImportFromAuction"
    Public Const ActionLog As String = "ActionLog"
    ''' <summary>
    ''' These are the replica keys. ServiceMergeReplica and ServiceMergeReplica2 are separate keys
    ''' and must both stay distinct.
    ''' </summary>
    Public Const ServiceReplica As String = "ServiceReplica"
    Public Const ServiceMergeReplica As String = "ServiceMergeReplica"
    Public Const ServiceMergeReplica2 As String = "ServiceMergeReplica2"
    Public Const ServiceResetReplica As String = "ServiceResetReplica"
    ''' <summary>
    ''' These keys cover the user password, the licence manager, lookups and living wage services.
    ''' </summary>
    Public Const ServiceUserPasswd As String = "ServiceUserPasswd"
    Public Const ServiceLicenceManager As String = "ServiceLicenceManager"
    Public Const ServiceLookups As String = "ServiceLookups"
    ''' <summary>
    ''' The spelling BackgroundProces is the key itself. Correcting it would break any caller that
    ''' uses the literal text.
    ''' </summary>
    Public Const BackgroundProces As String = "BackgroundProces"
    Public Const ServiceLivingWage As String = "ServiceLivingWage"
    ''' <summary>
    ''' These keys open parts of the datamart: consents and the registration petition.
    ''' </summary>
    Public Const OpenDatamartConsents As String = "OpenDatamartConsents"
    Public Const OpenDatamartRegPetition As String = "OpenDatamartRegPetition"
    Public Const ServiceParams As String = "ServiceParams"
    ''' <summary>
    ''' Elrolor commands. Every value here must stay unique, because two equal strings would be the
    ''' same key.
    ''' </summary>
    Public Const ServiceElrolorLogin As String = "ServiceElrolorLogin"
    Public Const ServiceElrolorAssembly As String = "ServiceElrolorAssembly"
    Public Const ServiceElrolorNewMessageBySearch As String = "ServiceElrolorNewMessageBySearch"
    Public Const ServiceFedresursArbitralDecree As String = "ServiceFedresursArbitralDecree"
    Public Const ServiceElrolorNewMessage As String = "ServiceElrolorNewMessage"
    Public Const ServiceElrolorNewDeptor As String = "ServiceElrolorNewDeptor"
    Public Const ServiceElrolorNewTradeMessage As String = "ServiceElrolorNewTradeMessage"
    Public Const ServiceElrolorAssemblyResult As String = "ServiceElrolorAssemblyResult"
    Public Const ServiceElrolorReceivingDemand As String = "ServiceElrolorReceivingDemand"
    Public Const ServiceElrolorCommAssembly As String = "ServiceElrolorCommAssembly"
    Public Const ServiceElrolorCommAssemblyResult As String = "ServiceElrolorCommAssemblyResult"
    Public Const ServiceElrolorWorkerAssembly As String = "ServiceElrolorWorkerAssembly"
    Public Const ServiceElrolorWorkerAssemblyResult As String = "ServiceElrolorWorkerAssemblyResult"
    Public Const ServiceElrolorBuilderAssembly As String = "ServiceElrolorBuilderAssembly"
    Public Const ServiceElrolorBuilderAssemblyResult As String = "ServiceElrolorBuilderAssemblyResult"
    Public Const ServiceElrolorProcedureExtension As String = "ServiceElrolorProcedureExtension"
    Public Const ServiceElrolorStatementAU As String = "ServiceElrolorStatementAU"
    Public Const ServiceElrolorAppraiserReport As String = "ServiceElrolorAppraiserReport"
    Public Const ServiceElrolorDeliberateBankruptcy As String = "ServiceElrolorDeliberateBankruptcy"
    Public Const ServiceElrolorFailureToApplyRulesOnExemption As String = "ServiceElrolorFailureToApplyRulesOnExemption"
    Public Const ServiceElrolorDeclarationPersonSubsidiary As String = "ServiceElrolorDeclarationPersonSubsidiary"
    Public Const ServiceElrolorActPersonSubsidiary As String = "ServiceElrolorActPersonSubsidiary"
    Public Const ServiceSatisfactionApplications As String = "ServiceSatisfactionApplications"
    Public Const ServiceElrolorCreditorChoiceRightSubsidiary As String = "ServiceElrolorCreditorChoiceRightSubsidiary"
    Public Const ServiceElrolorPropertyInventoryResult As String = "ServiceElrolorPropertyInventoryResult"
    Public Const ServiceElrolorCompletionOfProcedures As String = "ServiceElrolorCompletionOfProcedures"
    Public Const ServiceElrolorOnTerminationOfProceedings As String = "ServiceElrolorOnTerminationOfProceedings"
    ''' <summary>
    ''' The remaining service, Elrolor and EFRSB commands.
    ''' </summary>
    Public Const NoticeOfCollectionFromArbitrManager As String = "NoticeOfCollectionFromArbitrManager"
    Public Const ServiceIllegalActions As String = "ServiceIllegalActions"
    Public Const ServiceElrolorAboutLiberationAU As String = "ServiceElrolorAboutLiberationAU"
    Public Const ServiceEFRSBFinalReport As String = "ServiceEFRSBFinalReport"
    Public Const ServiceElrolorList As String = "ServiceElrolorList"
    Public Const ServiceArbitrActOfWebsite As String = "ServiceArbitrActOfWebsite"
    Public Const ServiceCourtDocuments As String = "ServiceCourtDocuments"
    Public Const ServiceBankruptcyPetitionPhysical As String = "ServiceBankruptcyPetitionPhysical"
    ''' <summary>
    ''' These keys cover adding a manager, blocking the workplace, and running the latest available
    ''' update.
    ''' </summary>
    Public Const AdditionManager As String = "AdditionManager"
    Public Const BlockingWorkplace As String = "BlockingWorkplace"
    Public Const RunLastAvailableUpdate As String = "RunLastAvailableUpdate"
    ''' <summary>
    ''' These are the community and external page keys: the forum, voting, the datamart, deals and
    ''' the deposit court.
    ''' </summary>
    Public Const CommunityOpenAMAForum As String = "CommunityOpenAMAForum"
    Public Const GoToVote As String = "GoToVote"
    Public Const OpenDatamart As String = "OpenDatamart"
    Public Const OpenDeals As String = "OpenDeals"
    Public Const OpenDepositCourt As String = "OpenDepositCourt"
    ''' <summary>
    ''' The keys with the Help prefix cover documentation, about, feedback mail, the log and the
    ''' forum actions.
    ''' </summary>
    Public Const HelpDocBase As String = "HelpDocBase"
    Public Const HelpAbout As String = "HelpAbout"
    Public Const HelpMailFeedback As String = "HelpMailFeedback"
    Public Const HelpShowLog As String = "HelpShowLog"
    Public Const HelpDocumentation As String = "HelpDocumentation"
    Public Const HelpForumVisit As String = "HelpForumVisit"
    Public Const HelpForumFind As String = "HelpForumFind"
    Public Const HelpForumAsk As String = "HelpForumAsk"
    ''' <summary>
    ''' The keys with the Registry prefix cover incoming mail, the several account transaction
    ''' outcome keys, and mass living wage repayments.
    ''' </summary>
    Public Const RegistryMailIn As String = "RegistryMailIn"
    Public Const RegistryAccountTransactionOutcome As String = "RegistryAccountTransactionOutcome"
    Public Const RegistryAccountTransactionPostOutcome As String = "RegistryAccountTransactionPostOutcome"
    Public Const RegistryAccountTransactionEfrsbOutcome As String = "RegistryAccountTransactionEfrsbOutcome"
    Public Const RegistryAccountTransactionKommersantOutcome As String = "RegistryAccountTransactionKommersantOutcome"
    Public Const RegistryMassiveLivingWageRepayments As String = "RegistryMassiveLivingWageRepayments"
    ''' <summary>
    ''' The Word add-in has paired keys for install and uninstall.
    ''' </summary>
    Public Const InstallWordAddin As String = "InstallWordAddin"
    Public Const UninstallWordAddin As String = "UninstallWordAddin"
    ''' <summary>
    ''' These keys cover digital signing, the MIRENOR utility, bank extract orders, packet request
    ''' settings, and creating or selecting a special account application.
    ''' </summary>
    Public Const SignDigitalSignature As String = "SignDigitalSignature"
    Public Const OpenMIRENORUtil As String = "OpenMIRENORUtil"
    Public Const BankExtractsOrders As String = "BankExtractsOrders"
    Public Const OpenPacketRequestSettings As String = "OpenPacketRequestSettings"
    Public Const CreateSpecialAccountApplication As String = "CreateSpecialAccountApplication"
    Public Const SelectSpecialAccountApplication As String = "SelectSpecialAccountApplication"
End Class
End Namespace
