' Holds string identifiers of application commands as constants. Heading comments split them into
' file, service, community and help groups, with procedure-list, menu, registry and tool commands
' outside those headings. Each value is the same text as its constant's name, except for one
' constant noted where it is declared. Because these are Const members, their values are copied
' into each compiled caller, so a changed value reaches another assembly only after that assembly
' is rebuilt.
Namespace CreditorClaims

    ''' <summary>
    ''' Only constants live here; they are read through the type name, as in CommandNames4.FileExit.
    ''' </summary>
    Public NotInheritable Class CommandNames4
        ''' <summary>
        ''' The procedure-list and menu-building commands come before the first menu heading and
        ''' belong to no menu group.
        ''' </summary>
        Public Const RefreshProcedureList As String = "RefreshProcedureList"
        Public Const FillProcedureList As String = "FillProcedureList"
        '            0.5.4251
        Public Const FillManagerProperties As String = "FillManagerProperties"
        Public Const ProcedureChanging As String = "ProcedureChanging"
        Public Const SelectProcedureFromRegistry As String = "SelectProcedureFromRegistry"
        Public Const SelectProcedureFromState As String = "SelectProcedureFromState"
        Public Const CreateSectionMenu As String = "CreateSectionMenu"
        Public Const UpdateSectionMenu As String = "UpdateSectionMenu"
        Public Const UpdateActionMenu As String = "UpdateActionMenu"
        'Файл
        Public Const ManagerSettings As String = "ManagerSettings"
        ''' <summary>
        ''' Showing and hiding the left panel are two separate commands, each with its own
        ''' identifier, rather than one toggle.
        ''' </summary>
        Public Const ShowLeftPanel As String = "ShowLeftPanel"
        Public Const HideLeftPanel As String = "HideLeftPanel"
        Public Const CheckProxy As String = "CheckProxy"
        ''' <summary>
        ''' FileLogout, FileDbAdmin, FileDbAdminMaintenance and FileExit carry the File prefix, but
        ''' the group under the file heading also holds Service-prefixed names. The prefix therefore
        ''' does not tell which menu a command belongs to.
        ''' </summary>
        Public Const FileLogout As String = "FileLogout"
        Public Const FileDbAdmin As String = "FileDbAdmin"
        Public Const FileDbAdminMaintenance As String = "FileDbAdminMaintenance"
        Public Const FileExit As String = "FileExit"
        Public Const ShowManagerReportPreviewCommand As String = "ShowManagerReportPreviewCommand"
        Public Const ServiceShowTaskListPanel As String = "ServiceShowTaskListPanel"
        ''' <summary>
        ''' Expanding and collapsing the manager task list panel are distinct commands, and so are
        ''' closing and updating its panels.
        ''' </summary>
        Public Const ExpandManagerTaskListPanel As String = "ExpandManagerTaskListPanel"
        Public Const CollapseManagerTaskListPanel As String = "CollapseManagerTaskListPanel"
        Public Const ServiceCloseManagerTaskPanel As String = "ServiceCloseManagerTaskPanel"
        Public Const ServiceCloseManagerTaskPropsPanel As String = "ServiceCloseManagerTaskPropsPanel"
        Public Const ServiceUpdateManagerTaskPanel As String = "ServiceUpdateManagerTaskPanel"
        Public Const ServiceFileExplorer As String = "ServiceFileExplorer"
        Public Const ServiceInstruction As String = "ServiceInstruction"
        Public Const ServiceStatute As String = "ServiceStatute"
        Public Const ServiceCalendar As String = "ServiceCalendar"
        Public Const ServiceCalculator As String = "ServiceCalculator"
        Public Const ServiceExportContact As String = "ServiceExportContact"
        Public Const ServiceExportProcedure As String = "ServiceExportProcedure"
        ''' <summary>
        ''' ServiceExportReportXML and ServiceExportReportXMLN differ only by the trailing N.
        ''' Because one value is a prefix of the other, any text match on them has to compare the
        ''' whole string.
        ''' </summary>
        Public Const ServiceExportReportXML As String = "ServiceExportReportXML"
        Public Const ServiceExportReportXMLN As String = "ServiceExportReportXMLN"
        Public Const ServiceImportAssets As String = "ServiceImportAssets"
        Public Const ServiceImportCreditorExcel As String = "ServiceImportCreditorExcel"
        ''' <summary>
        ''' The import commands below differ in their leading word. ImportFrom1CCommand ends in
        ''' Command, while the others end in 1CImport, and each value follows its name exactly.
        ''' </summary>
        Public Const AccountTransaction1CImport As String = "AccountTransaction1CImport"
        Public Const Contact1CImport As String = "Contact1CImport"
        Public Const Km1CImport As String = "Km1CImport"
        Public Const ImportFrom1CCommand As String = "ImportFrom1CCommand"
        Public Const ImportBankStatement As String = "ImportBankStatement"
        Public Const ServicePrepareReport As String = "ServicePrepareReport"
        Public Const ServiceExportToAuction As String = "ServiceExportToAuction"
        Public Const ServiceImportFromAuction As String = "ServiceImportFromAuction"
        Public Const ActionLog As String = "ActionLog"
        'Сервис
        Public Const ServiceReplica As String = "ServiceReplica"
        ''' <summary>
        ''' ServiceMergeReplica and ServiceMergeReplica2 are separate commands, and as with the XML
        ''' export pair, one value is a prefix of the other.
        ''' </summary>
        Public Const ServiceMergeReplica As String = "ServiceMergeReplica"
        Public Const ServiceMergeReplica2 As String = "ServiceMergeReplica2"
        Public Const ServiceResetReplica As String = "ServiceResetReplica"

        ''' <summary>
        ''' The user, licence, lookup, living-wage, datamart and parameter commands follow the
        ''' replica group without a heading of their own.
        ''' </summary>
        Public Const ServiceUserPasswd As String = "ServiceUserPasswd"
        Public Const ServiceLicenceManager As String = "ServiceLicenceManager"
        Public Const ServiceLookups As String = "ServiceLookups"
        Public Const ServiceLivingWage As String = "ServiceLivingWage"
        Public Const OpenDatamartConsents As String = "OpenDatamartConsents"
        Public Const OpenDatamartRegPetition As String = "OpenDatamartRegPetition"
        Public Const ServiceParams As String = "ServiceParams"
        ''' <summary>
        ''' The ServiceElrolor commands that follow each name a separate message kind. Every value must
        ''' stay unique.
        ''' </summary>
        Public Const ServiceElrolorLogin As String = "ServiceElrolorLogin"
        ''' <summary>
        ''' This block is mixed. Names such as ServiceFedresursArbitralDecree and
        ''' ServiceSatisfactionApplications sit among the ServiceElrolor constants, so not every
        ''' member here carries that prefix.
        ''' </summary>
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
        ''' <summary>
        ''' This is the one constant whose value differs from its name. Code holding LicenseService
        ''' sends or compares the text ServiceElrolorCreditorChoiceRightSubsidiary, and no other
        ''' constant here has that value, so uniqueness still holds.
        ''' </summary>
        Public Const LicenseService As String = "ServiceElrolorCreditorChoiceRightSubsidiary"
        Public Const ServiceElrolorPropertyInventoryResult As String = "ServiceElrolorPropertyInventoryResult"
        Public Const ServiceElrolorCompletionOfProcedures As String = "ServiceElrolorCompletionOfProcedures"
        Public Const ServiceElrolorOnTerminationOfProceedings As String = "ServiceElrolorOnTerminationOfProceedings"
        ''' <summary>
        ''' This name has no Service prefix even though it sits among the message commands, so it
        ''' must be used exactly as spelled.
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
        ''' AdditionManager, BlockingWorkplace and RunLastAvailableUpdate stand apart from the
        ''' message block. The comments above some of them are notes and do not affect any value.
        ''' </summary>
        Public Const AdditionManager As String = "AdditionManager"
        '04.06.2016 Ограничение прав на изменение для второго и последующего пользователей
        Public Const BlockingWorkplace As String = "BlockingWorkplace"
        '            0.5.4444
        Public Const RunLastAvailableUpdate As String = "RunLastAvailableUpdate"
        ' Сообщество
        Public Const CommunityOpenAMAForum As String = "CommunityOpenAMAForum"
        ''' <summary>
        ''' These community commands follow the forum command under the community heading.
        ''' </summary>
        Public Const GoToVote As String = "GoToVote"
        Public Const OpenDatamart As String = "OpenDatamart"
        Public Const OpenDeals As String = "OpenDeals"
        Public Const OpenDepositCourt As String = "OpenDepositCourt"
        'Помощь
        Public Const HelpDocBase As String = "HelpDocBase"
        ''' <summary>
        ''' The help commands run from HelpDocBase to HelpForumAsk. HelpDocBase and
        ''' HelpDocumentation are two different identifiers.
        ''' </summary>
        Public Const HelpAbout As String = "HelpAbout"
        Public Const HelpMailFeedback As String = "HelpMailFeedback"
        '04.06.2016 Показать лог
        Public Const HelpShowLog As String = "HelpShowLog"
        Public Const HelpDocumentation As String = "HelpDocumentation"
        ' 0.5.359 08.09.2016 Открытие страницы форума в браузере
        Public Const HelpForumVisit As String = "HelpForumVisit"
        Public Const HelpForumFind As String = "HelpForumFind"
        Public Const HelpForumAsk As String = "HelpForumAsk"

        ''' <summary>
        ''' The registry commands share the Registry prefix. The four AccountTransaction constants
        ''' differ only in the middle word (none, Post, Efrsb, Kommersant), so each must be written
        ''' out in full.
        ''' </summary>
        Public Const RegistryMailIn As String = "RegistryMailIn"
        Public Const RegistryAccountTransactionOutcome As String = "RegistryAccountTransactionOutcome"
        Public Const RegistryAccountTransactionPostOutcome As String = "RegistryAccountTransactionPostOutcome"
        Public Const RegistryAccountTransactionEfrsbOutcome As String = "RegistryAccountTransactionEfrsbOutcome"
        Public Const RegistryAccountTransactionKommersantOutcome As String = "RegistryAccountTransactionKommersantOutcome"
        Public Const RegistryMassiveLivingWageRepayments As String = "RegistryMassiveLivingWageRepayments"

        '            0.5.4207
        Public Const InstallWordAddin As String = "InstallWordAddin"
        ''' <summary>
        ''' InstallWordAddin and UninstallWordAddin form a pair of separate commands.
        ''' </summary>
        Public Const UninstallWordAddin As String = "UninstallWordAddin"

        ''' <summary>
        ''' These remaining tool commands share neither a prefix nor a heading.
        ''' </summary>
        Public Const SignDigitalSignature As String = "SignDigitalSignature"
        Public Const OpenMIRENORUtil As String = "OpenMIRENORUtil"
        Public Const BankExtractsOrders As String = "BankExtractsOrders"
        Public Const OpenPacketRequestSettings As String = "OpenPacketRequestSettings"

    End Class

End Namespace
