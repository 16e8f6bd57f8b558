namespace Interop.Instruction
{
    /// <summary>
    /// Идентификаторы инструкций
    /// </summary>
    public enum InstructionUrlIds
    {
        /// <summary>
        /// По умолчанию ничего не придумано
        /// </summary>
        None = 0,
        /// <summary>
        /// Выплата пенсии
        /// </summary>
        MassRepayment = 1,
        /// <summary>
        /// Подпись ОЭТП менеджером
        /// </summary>
        ManagerSign = 2,
        /// <summary>
        /// Синхронизация контента при обменах
        /// </summary>
        SyncContentOnDataExchange = 3,
        /// <summary>
        /// Замена рабочего места (для ЕФРСБ)
        /// </summary>
        ReplaceWorkplace = 4,
        /// <summary>
        /// ИНСТРУКЦИЯ: ПОЛИТИКА КОНФИДЕНЦИАЛЬНОСТИ И ОБРАБОТКИ ПЕРСОНАЛЬНЫХ ДАННЫХ ДЛЯ ПОЛЬЗОВАТЕЛЕЙ САЙТА
        /// </summary>
        PrivacyPolicyGalteNor = 5,
        /// <summary>
        /// Each member's number is the page id sent in the link, so renumbering a member changes
        /// which page opens.
        /// </summary>
        PublicOfferSupport = 6,
        /// <summary>
        /// ИНСТРУКЦИЯ: ТРАНЗАКЦИИ ПО СЧЕТАМ ДЕЛА
        /// </summary>
        AccountTransactions = 7,
        /// <summary>
        /// ИНСТРУКЦИЯ: ЭЛЕКТРОННЫЕ ПОДПИСИ
        /// </summary>
        DigitalSignatureManager = 8,
        /// <summary>
        /// ИНСТРУКЦИЯ: НОМЕРАЦИЯ ПИСЕМ
        /// </summary>
        NumberingMail = 9,
        /// <summary>
        /// ИНСТРУКЦИЯ: ПОДГОТОВИТЬ УВЕДОМЛЕНИЕ О ПРОДАЖЕ
        /// </summary>
        BiddingPrepare = 10,
        /// <summary>
        /// работа массового прогона вкладки 
        /// </summary>
        Massa = 11,
        /// <summary>
        /// ИНСТРУКЦИЯ: УСЛОВИЯ ИСПОЛЬЗОВАНИЯ СЕРВИСА DATAMART
        /// </summary>
        DatamartOffert = 12,
        /// <summary>
        /// ИНСТРУКЦИЯ: ДОГОВОР ОФЕРТЫ
        /// </summary>
        GaltenorOffert = 13,
        /// <summary>
        /// Формирование пакетов документов в одном документе
        /// </summary>
        RegulationContactPacketGeneration = 14,
        ManProcMoveRIToRD = 15,
        DordadorPageWithLoginPopup = 16,
        /// <summary>
        /// Инструкция по регистрации персон по контрольным цифрам
        /// </summary>
        LoadControlPersons = 17,
        /// <summary>
        /// Отчет о расходовании денежных средств для Закона 91-ФЗ
        /// </summary>
        AdvanceReport = 18,
        /// <summary>
        /// ИНСТРУКЦИЯ: Возложения полномочий АУ на застройщика
        /// </summary>
        DeveloperBankruptcy = 19,
        /// <summary>
        /// Members from here on carry no description; their numbers must stay as they are because
        /// each is sent as a page id.
        /// </summary>
        CreditorMeetingsRepresentative = 20,
        AMAssistantHelpMain = 21,
        UniversalImportExcel = 22,
        ForumIndex = 23,
        ForumFind = 24,
        ForumAsk = 25,
        ForumProfessional = 26,
        ProcededureContinueHistoryInstruction = 27,
        ManProcTeamInstruction = 28,
        Webview2RuntimeInstall = 29,
        Maintenance = 30,
        Rates = 31,
        ChapterContact = 32,
        ChapterDocument = 33,
        ChapterMeeting = 34,
        ChapterCreditorRegistry = 35,
        ChapterMail = 36,
        ChapterFinanaliz = 37,
        ChapterAnalitics = 38,
        ChapterScheduller = 39,
        PrepareForBidding = 40,
        NewPersonalReportAU_RI_UD = 41,
        NewPersonalReportAU_RD = 42,
        MoratoriumInterest = 43,
        /// <summary>
        /// Numbers 44, 45, 55 to 59 and 62 have no member; the int overload of GetUrl can still
        /// build links for them.
        /// </summary>
        ParametersReportAU = 46,
        DepositCourt = 47,
        MonitoringProcedures = 48,
        FormDataAboutMessageEfrsb = 49,
        DuplicateControlMovie = 50,
        MassReportsPhysical = 51,
        ReceivingPayments = 52,
        ArbitrDocsAttachment = 53,
        ExportImportProcedure = 54,
        PacketReports = 60,
        FormDataAboutMessageEfrsbForCreditorClaim = 61,
        AMAOffert = 63,
        MailOutResponse = 64,
        /// <summary>
        /// Members without an explicit value must not be added to this enum, since they would take
        /// the number after the last member and could clash with page ids reached through the int
        /// overload.
        /// </summary>
        RegulationOrgPacketRequestInstruction = 65,
        AboutEnterprise = 66,
        AccountRecognitionAndOpeningInstruction = 67,
        ActionsDocuments = 68,
        Analytics = 69,
        AnalyticsHelp = 70,
        ArbitralAdministratorEfrsb = 71,
        AttachmentsWayForArbitr = 72,
        Auction = 73,
        BackgroundDataTransfer = 74,
        BankrDeposit = 75,
        BlncRgstrCrdtrs = 76,
        CitizenProperty = 77,
        Contacts = 78,
        CreditorClaim = 79,
        CurrentClaimsRegistry = 80,
        DebtorDebtBiddingPrepares = 81,
        DeptorsPropertySvcInstr = 82,
        DocCommandsAccountTransactionEdit = 83,
        DordadorLinkToDeveloper = 84,
        EZP = 85,
        EfrsbMessage = 86,
        FP_DP_OperationListAndExcel = 87,
        FedresursControlerInstruction = 88,
        Form65 = 89,
        FraudFinanceNsv = 90,
        Galtenor = 91,
        GaltenorOnSite_RegisterExchange = 92,
        GeneratingQuarterryReportAu = 93,
        HideVitrineOnSite = 94,
        ImportExport = 95,
        ImportFromExcel = 96,
        Info_about_deposit = 97,
        InventoryCitizen = 98,
        LivingExpenseTable = 99,
        LotList = 100,
        MailOutRequestSettings = 101,
        MailWorking = 102,
        ManagerMagick = 103,
        ManagerProceduresContinue = 104,
        ManagerReport = 105,
        ManagerReportInventory = 106,
        MimelioRequestsSection = 107,
        MimelioSubscribe = 108,
        Module_OpenSpecialAccounts = 109,
        NotarialPacketRequest = 110,
        PKIN029 = 111,
        PacketRequestPhysical = 112,
        PageToAuctionListControl = 113,
        Pressing_a_document = 114,
        ProcedureAction = 115,
        ProcedureBargainingNew = 116,
        ProcedureContinueHelp = 117,
        ProcedureMove = 118,
        ProceduresArchivalManagement_Realize = 119,
        ProlongationOfTheProcedure = 120,
        RPAuthData = 121,
        ReceivedIncome = 122,
        Registry = 123,
        RegistryClaimSection = 124,
        RegulationContact = 125,
        Resk = 126,
        RsitLoginPopup = 127,
        SettingsRegulationContact = 128,
        WorkGroupForum = 129,
        bank_extracte = 130,
        ePurchaseInfo = 131,
        efrsb = 132,
        inctrucrion_register = 133,
        instraction_add_fin_oper = 134,
        reports_thing = 135,
        ДЕЙСТВИЯ_ЗАДАЧА_1 = 136,
        МассаВсе = 137,
        ПЛАН_РЕСТРУКТУРИЗАЦИИ = 138,
        ЭтапProcessWork = 139,
        // The same pages under other names.
        Instruction_49 = FormDataAboutMessageEfrsb,
        Instruction_ExportImportProcedure = ExportImportProcedure,
        MaintenanceDatabase = Maintenance,
        MimelioSubcribe = MimelioSubscribe,
        MimelioSubscribeInstruction = MimelioSubscribe
    }
}
