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
        RegulationOrgPacketRequestInstruction = 65
    }
}
