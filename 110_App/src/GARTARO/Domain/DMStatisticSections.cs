namespace GARTARO.Domain
{
    /// <summary>
    /// Справочник секций
    /// </summary>
    public enum DMStatisticSections
    {
        /// <summary>
        /// Перейти к повестке
        /// </summary>
        CreditorMeetingsGoToAgenda = 1,

        /// <summary>
        /// Оформить протокол
        /// </summary>
        CreditorMeetingsProtocol = 2,

        /// <summary>
        /// Отсутствующий кредитор. Перейти к повестке
        /// </summary>
        CreditorMeetingsAbsentGoToAgenda = 3,

        /// <summary>
        /// Отсутствующий кредитор. Оформить протокол
        /// </summary>
        CreditorMeetingsProtocolAbsent = 4,

        /// <summary>
        /// Создать требование кредитора
        /// </summary>
        CreateCreditorClaim = 5,

        /// <summary>
        /// 'Добавить платеж'
        /// </summary>
        CreateMassPayment = 6,

        /// <summary>
        /// Печать реестра
        /// </summary>
        PrintRegistry = 7,

        /// <summary>
        /// Создать исходящее письмо (старая форма)
        /// </summary>
        CreateOldOutcomeRegular = 8,

        /// <summary>
        /// Создать входящее письмо
        /// </summary>
        CreateMailIn = 9,

        /// <summary>
        /// Создать реестр на отправку заказного письма
        /// </summary>
        CreateRussianPostBatch = 10,

        /// <summary>
        /// Создать личный предмет
        /// </summary>
        CreatePersonalItem = 11,

        /// <summary>
        /// Создать объект КМ
        /// </summary>
        CreateKMItem = 12,

        /// <summary>
        /// Создать удержание (долг) должника в пользу ВУ (доп.выплаты)
        /// </summary>
        CreateDebtorDebt = 13,

        /// <summary>
        /// Создать встречу
        /// </summary>
        CreateAppointment = 14,

        /// <summary>
        /// Создать торговый лот
        /// </summary>
        CreateTradeLot = 15,

        /// <summary>
        /// Создать сделку
        /// </summary>
        CreateDeal = 16,

        /// <summary>
        /// ФА Формирование пакета. Выбор документов
        /// </summary>
        PacketRequest = 17,

        /// <summary>
        /// ФА Формирование пакета. Формирование пакета. Массовый вывод ФА
        /// </summary>
        PacketRequestPrint = 18,

        /// <summary>
        /// ФА Формирование пакета. ФА сохраняются в архив, если ФА не существует (требуется ред-ние)
        /// </summary>
        PacketRequestEdit = 19,

        /// <summary>
        /// ФА Иное лицо (Формирование пакета. Выбор документов)
        /// </summary>
        SubsidiaryPacketRequest = 20,

        /// <summary>
        /// ФА Иное лицо (Формирование пакета. Формирование пакета. Массовый вывод ФА)
        /// </summary>
        SubsidiaryPacketRequestPrint = 21,

        /// <summary>
        /// ФА Иное лицо (Формирование пакета. ФА сохраняются в архив, если ФА не существует (требуется ред-ние))
        /// </summary>
        SubsidiaryPacketRequestEdit = 22,

        /// <summary>
        /// ФА Супруг (Формирование пакета. Выбор документов)
        /// </summary>
        SpousePacketRequest = 23,

        /// <summary>
        /// ФА Супруг (Формирование пакета. Формирование пакета. Массовый вывод ФА)
        /// </summary>
        SpousePacketRequestPrint = 24,

        /// <summary>
        /// ФА Супруг (Формирование пакета. ФА сохраняются в архив, если ФА не существует (требуется ред-ние))
        /// </summary>
        SpousePacketRequestEdit = 25,

        /// <summary>
        /// Опубликовать сообщения с ЭФИР
        /// </summary>
        PublishElrolorMessage = 26,

        /// <summary>
        /// Печать финанализа
        /// </summary>
        PrintFinanaliz = 27,

        /// <summary>
        /// Задача управляющего. Опубликовать в ЭФИР. Создать решение собрания
        /// </summary>
        ManagerTaskPublishElrolorCreateRI = 28,

        /// <summary>
        /// Задача управляющего. Опубликовать в ЭФИР. Создать протокол собрания
        /// </summary>
        ManagerTaskPublishElrolorCreateKP = 29,

        /// <summary>
        /// Задача управляющего. Проведение собрания кредиторов. Завершить (Нажатие кнопки завершить)
        /// </summary>
        ManagerTaskCompleteCreditorMeeting = 30,

        /// <summary>
        /// Создание требования кредитора на имущество в строении.
        /// </summary>
        CreateBuildingCreditorClaim = 31,

        /// <summary>
        /// Предпросмотр отчета. Открылись получатели
        /// </summary>
        ReportPreviewRecipients = 32,

        /// <summary>
        /// Предпросмотр отчета. Предварительный просмотр в WORD
        /// </summary>
        ReportPreviewOpenMSWord = 33,

        /// <summary>
        /// Рабочие. Формирование пакета. Выбор документов
        /// </summary>
        WorkersPacketRequest = 34,

        /// <summary>
        /// ФА Формирование пакета. Формирование пакета. Массовый вывод Рабочие
        /// </summary>
        WorkersPacketRequestPrint = 35,

        /// <summary>
        /// ФА Формирование пакета. Рабочие сохраняются в архив, если ФА не существует (требуется ред-ние)
        /// </summary>
        WorkersPacketRequestEdit = 36,

        /// <summary>
        /// ФА Основной счет должника. Формирование пакета. Выбор документов
        /// </summary>
        MainDebtorAccountPacketRequest = 37,

        /// <summary>
        /// ФА Основной счет должника. Формирование пакета. Формирование пакета. Массовый вывод ФА
        /// </summary>
        MainDebtorAccountPacketRequestPrint = 38,

        /// <summary>
        /// ФА Основной счет должника. Формирование пакета. ФА сохраняются в архив, если ФА не существует (требуется ред-ние)
        /// </summary>
        MainDebtorAccountPacketRequestEdit = 39,

        /// <summary>
        /// ФА Счет должника. Формирование пакета. Выбор документов
        /// </summary>
        DebtorAccountPacketRequest = 40,

        /// <summary>
        /// ФА Счет должника. Формирование пакета. Формирование пакета. Массовый вывод ФА
        /// </summary>
        DebtorAccountPacketRequestPrint = 41,

        /// <summary>
        /// ФА Счет должника. Формирование пакета. ФА сохраняются в архив, если ФА не существует (требуется ред-ние)
        /// </summary>
        DebtorAccountPacketRequestEdit = 42,

        /// <summary>
        /// Создание исходящего письма по прожиточному минимуму "Создать письмо о прожиточном минимуме или об ущемлении имущественных прав".
        /// </summary>
        CreateOutcomeLivingWage = 43,

        /// <summary>
        /// Создание исходящего письма (ЕФРСБ)
        /// </summary>
        CreateOutcomeEfrsb = 44,

        /// <summary>
        /// Создание исходящего письма из письма
        /// </summary>
        CreateOutcomeFromMail = 45,

        /// <summary>
        /// Создание исходящего письма по печатному изданию "Создать"
        /// </summary>
        CreateOutcomeFromNewspaper = 46,

        /// <summary>
        /// Создание входящего письма
        /// </summary>
        CreateIncomeRegular = 47,

        /// <summary>
        /// Без раздела//Прикрепить фото
        /// </summary>
        AttachOutcomePhoto = 48,

        /// <summary>
        /// Создание группы счетов
        /// </summary>
        CreateAccountGroup = 49,

        /// <summary>
        /// Запрос справки по счету должника
        /// </summary>
        RequestInformationOnAccountsDebtorProps = 50,

        /// <summary>
        /// Создать ипотечный счет (РД)
        /// </summary>
        CreateDebtorAccountMortgage = 51,

        /// <summary>
        /// Открыть произвольный регистрационный счет (PC)
        /// </summary>
        CreateDebtorAccountMakings = 52,

        /// <summary>
        /// Создание работника
        /// </summary>
        WorkersCreate = 53,

        /// <summary>
        /// Импорт работников (из Excel файла)
        /// </summary>
        WorkersImport = 54,

        /// <summary>
        /// Создание собрания работников
        /// </summary>
        CreateMeetingWorker = 55,

        /// <summary>
        /// Создание группы проекта
        /// </summary>
        ProjectGroupCreate = 56,

        /// <summary>
        /// Изменение роли пользователя
        /// </summary>
        ProjectGroupChangeUserRole = 57,

        /// <summary>
        /// Роли Группы проекта согласно выбранной процедуре
        /// </summary>
        ProjectGroupByProcedureSelected = 58,

        /// <summary>
        /// Документы должника - Импорт сведений о доходах
        /// </summary>
        ImportDebtorIncome = 59,

        /// <summary>
        /// Документы должника - Добавление сведений о доходах
        /// </summary>
        AddedDebtorIncome = 60,

        /// <summary>
        /// Супруг должника - Добавлен супруг должника
        /// </summary>
        AddDebtorSpouse = 61,

        /// <summary>
        /// Супруг должника - Добавлен иждивенец
        /// </summary>
        AddDebtorDependent = 62,

        /// <summary>
        /// Контролирующие лица - Импорт контролирующих лиц
        /// </summary>
        ImportControlPerson = 63,

        /// <summary>
        /// Контролирующие лица - Создание контролирующего лица через интерфейс
        /// </summary>
        AddControlPerson = 64,

        /// <summary>
        /// Контролирующие лица - Создание нарушения
        /// </summary>
        AddViolation = 65,

        /// <summary>
        /// Контролирующие лица - Создание КП
        /// </summary>
        AddProsecution = 66,

        /// <summary>
        /// Требование кредитора .Создание требования о включении в реестр текущих платежей, составившего текущие платежи (при опорочивании)
        /// </summary>
        CreateClaimPriorLiquidationQuota = 67,

        /// <summary>
        /// Недвижимое имущество должника. Создание соДолевщика
        /// </summary>
        AddCoOwner = 68,

        /// <summary>
        /// Отдельная форма создания требования кредитора.Создает дубль ТК, ФА, PostItem.
        /// </summary>
        CreateCreditorClaimHistory = 69,

        /// <summary>
        /// Администратору - Загрузка синхронизации фотографий.
        /// </summary>
        DataTransferSyncPhotoSettings = 70,

        /// <summary>
        /// Администратору - настройка параметров работы фоновой синхронизации.
        /// </summary>
        DataTransferBackgroundSettings = 71,

        /// <summary>
        /// Календарь. Прикрепить ГугелКалендарь
        /// </summary>
        GoogleCalendarAttach = 72,

        /// <summary>
        /// ФА Должник.  Формирование пакета. ФА. Сохранение в формат PDF
        /// </summary>
        DebtorPacketRequestSavePDF = 73,

        /// <summary>
        /// ФА Супруг должника Формирование пакета. ФА Сохранение в формат PDF
        /// </summary>
        SpousePacketRequestSavePDF = 74,

        /// <summary>
        /// ФА Иное лицо должника. Формирование пакета. ФА Сохранение в формат PDF
        /// </summary>
        SubsidiaryPacketRequestSavePDF = 75,

        /// <summary>
        /// ФА Банк. счета. Сохранение в формат PDF
        /// </summary>
        BankPacketRequestSavePDF = 76,

        /// <summary>
        /// Сообщение в ЭФИР из карточки дела дела "Задания управляющего"
        /// </summary>
        RegisterProcedureElrolorMessageFromRegisterProcedure = 77,

        /// <summary>
        /// Сообщение в ЭФИР из меню MainToolbarManagerProcedure
        /// </summary>
        RegisterProcedureElrolorMessageFromMenu = 78,

        /// <summary>
        /// В форме ElrolorMessageUtil изменили текст
        /// </summary>
        RegisterProcedureElrolorMessageEditText = 79,

        /// <summary>
        /// Собрание комитета. Открытие формы создания собрания комитета
        /// </summary>
        CreateDeveloperMeeting = 80,

        /// <summary>
        ///  Развернутая форма создание исходящего письма. Создать документ из раздела «Сообщения» сразу в исходящие.
        /// </summary>
        CreateOutcomeRegular = 81,

        /// <summary>
        ///  Открыть архивный документ. (Открывает архивный документ на просмотр в MS Word.
        /// </summary>
        OpenDocumentFromArchive = 82,

        /// <summary>
        /// Раздел Счета - Выписки по счетам - Импорт выписок из MS Excel
        /// </summary>
        ImportBankStatement = 83,

        /// <summary>
        /// Подтверждение выполненных операций со счета (заданий) при закрытии формы загрузки банковской выписки
        /// </summary>
        ImportBankStatementAcceptOperations = 84,

        /// <summary>
        /// Раздел Дело о банкротстве - Выписки по счетам - Закрытие формы загрузки банковской выписки с сохранением загруженной информации.
        /// </summary>
        ImportAccountTransactions = 85,

        /// <summary>
        /// Правое меню (синие плитки): Меню Документы должника: Сведения о доходах
        /// </summary>
        MainToolbarDebtorProps = 86,

        /// <summary>
        /// Правое меню (синие плитки): Создать отчеты и идентификаторы: Сведения о доходах
        /// </summary>
        MainToolbarManagerProcedureProps = 87,

        /// <summary>
        /// Подпись Конкурсного управляющего - Прикрепить подпись
        /// </summary>
        LoadManagerSignImage = 88,

        /// <summary>
        /// Формирование пакета - Выбор документов
        /// </summary>
        PacketRequestAddManagerSignImage = 89,

        /// <summary>
        /// Подпись Конкурсного управляющего - Инструкция по установке
        /// </summary>
        OpenManagerSignInstruction = 90,

        /// <summary>
        /// Массовое погашение требований кредиторов - Инструкция по установке
        /// </summary>
        OpenMassRepaymentInstruction = 91,

        /// <summary>
        /// Мнимое И Преднамеренное Банкротство - Формирования Документов 
        /// </summary>
        OpenFictiousBankruptcyDoc = 92,

        /// <summary>
        /// Сведения ЕФРСБ - Сформировать отчетность - Заключительный
        /// </summary>
        OpenFinalEfrsbReport = 93,

        /// <summary>
        /// Выплаты по требованиям кредиторов - Доп. выплаты по требованию кредиторов - Указать выплаченную сумму 
        /// </summary>
        DebtorDebtSpecifyRepaidSum = 94,

        /// <summary>
        /// Выплаты по требованиям кредиторов - Доп. выплаты по требованию кредиторов - Добавить выплату
        /// </summary>
        DebtorDebtAddRepayment = 95,

        /// <summary>
        /// Выплаты по требованиям кредиторов - Доп. выплаты по требованию кредиторов - Добавить доход
        /// </summary>
        DebtorDebtAddIncome = 96,

        /// <summary>
        /// Выплаты по требованиям кредиторов - Доп. выплаты по требованию кредиторов - Сохранить доход
        /// </summary>
        DebtorDebtSaveSelectedIncome = 97,

        /// <summary>
        /// Формирование пакета. Массовый вывод процедур
        /// </summary>
        UCProcedureSelectorPrintProcedures = 98,

        /// <summary>
        /// Документы должника. Имущество. Мат. Средства. Создание ипотечного счета
        /// </summary>
        AddAnotherOneMortgageDebtorAccount = 99,

        /// <summary>
        /// Документы должника. Имущество. Мат. Средства. Объединение ипотечных счетов по объекту залога
        /// </summary>
        OpenMortgageAccountGroupForm = 100,

        /// <summary>
        /// Импорт КМ из Excel-файла.
        /// </summary>
        ImportKMFromExcel = 101,

        /// <summary>
        /// Импорт НДС из Excel-файла.
        /// </summary>
        ImportNDSFromExcel = 102,

        /// <summary>
        /// Импорт денежных средств из Excel-файла.
        /// </summary>
        ImportCashFromExcel = 103,

        /// <summary>
        /// Импорт доп. выплат из Excel-файла.
        /// </summary>
        ImportDebtorDebtFromExcel = 104,

        /// <summary>
        /// Проверка по 93.1 не включений в реестр ТК, ТП Основной счет + Банк. счета кроме ОСД.
        /// </summary>
        FACheckNotIncludedReport = 105,

        /// <summary>
        /// Денежные средства - Консолид. анализ дебиторской задолженности -  Отчет 
        /// </summary>
        KMConsolidatedAnalysisReceiveables = 106,

        /// <summary>
        /// Загрузить документ из архива (до 30 дней)
        /// </summary>
        OpenDocumentFromArchiveLess30Days = 107,

        /// <summary>
        /// Загрузить документ из архива (до 180 дней)
        /// </summary>
        OpenDocumentFromArchiveLess180Days = 108,

        /// <summary>
        /// Загрузить документ из архива (больше 180 дней)
        /// </summary>
        OpenDocumentFromArchiveMore180Days = 109,

        /// <summary>
        /// Регистр текущих кредиторских задолженностей. Создание требования
        /// </summary>
        RegisterCurCreditorClaim = 110,

        /// <summary>
        /// Карточка должника. Меню+. Печать
        /// </summary>
        PrintDebtor = 111,

        /// <summary>
        /// Документы должника. Выплаты. Добавить фото
        /// </summary>
        DebtorDebtAddPhoto = 112,

        /// <summary>
        /// Сообщения. Если человек открыл сам чат (его нажали)
        /// </summary>
        MessageClick = 113,

        /// <summary>
        /// Сообщения. Новость при старте системы (Human Services)
        /// </summary>
        MessageMobileVersionNewsClick = 114,

        /// <summary>
        /// Прикрепить файл (Master-Detail). Задания управляющего.
        /// </summary>
        AttachFileManagerProcedure = 115,

        /// <summary>
        ///  Прикрепить файл (Секция Drag And Drop). Имущество гражданина
        /// </summary>
        AttachFilePersonalProperty = 116,

        /// <summary>
        /// Создать личный предмет с залогодержателем
        /// </summary>
        CreatePersonalItemWithMortgagee = 117,

        /// <summary>
        /// Документы должника. Счета. Сменить баланс на дату
        /// </summary>
        AccountTransactionChangeBalanceDate = 118,

        /// <summary>
        /// Документ банк. В форме создания документа на вкладке «Банки и счета должника» в разделе «Нормативные данные», кнопка Сумма прожиточного минимума
        /// </summary>
        NormativeDataClick = 119,

        /// <summary>
        /// Старый стандартный отчет. Открытие формы Прочие → Отчеты
        /// </summary>
        OpenManagerReportOld = 120,

        /// <summary>
        /// Создание комитета
        /// </summary>
        CreateDatamartCommitteeAssembly = 121,

        /// <summary>
        /// Импорт ИП из 1С
        /// </summary>
        ImportFrom1C = 122,

        /// <summary>
        /// Открытие формы просмотра Состав расписания
        /// </summary>
        OpenUserListFromScheduleContentView = 123,

        /// <summary>
        /// Создание пользователя
        /// </summary>
        FormUsersCreateNewUserClick = 124,

        /// <summary>
        /// Сохранение пользователя
        /// </summary>
        FormUsersNewUserSave = 125,

        /// <summary>
        /// Удаление пользователя
        /// </summary>
        FormUsersDeleteUser = 126,

        /// <summary>
        /// Отчет в планировщике
        /// </summary>
        SchedullerShowReport = 127,

        /// <summary>
        /// Исполнитель в расписании
        /// </summary>
        SchedullerSelectAssignee = 128,

        /// <summary>
        /// Выполнить/продолжить/отложить/отменить
        /// </summary>
        SchedullerChangeTaskStatus = 129,

        /// <summary>
        /// Синхронизация с Google Календарем
        /// </summary>
        SchedullerSetSyncGoogleCalendar = 130,

        /// <summary>
        /// Таб История
        /// </summary>
        SchedullerShowHistoryTab = 131,

        /// <summary>
        /// Переход по ссылке на дело
        /// </summary>
        SchedullerGoCaseUrl = 132,

        /// <summary>
        /// Кнопка Подготовить помощник продаж на вкладке торгов формы LotProp 
        /// </summary>
        KMBiddingPrepareButtonClick = 133,

        /// <summary>
        /// Создать всех получателей формы KmBiddingPrepare 
        /// </summary>
        KMBiddingPrepareSetAllRecepients = 134,

        /// <summary>
        /// Создать уведомления о фиксации цены реализации для ПРО формы KmBiddingPrepare 
        /// </summary>
        KMBiddingPrepareSetProRecepients = 135,

        /// <summary>
        /// Сохранить формы KmBiddingPrepare 
        /// </summary>
        KMBiddingPrepareOKButtonClick = 136,

        /// <summary>
        /// Подтверждение факта подготовки торга и КП формы KmBiddingPrepare 
        /// </summary>
        KMBiddingPrepareConfirmClick = 137,

        /// <summary>
        /// Вкладка торги формы LotProp 
        /// </summary>
        KMItemPropsShowBiddingPrepareTab = 138,

        /// <summary>
        /// Установить стадию торгов формы LotProp 
        /// </summary>
        KMItemPropsChangeBiddingStage = 139,

        /// <summary>
        /// Признак необходимости публикации на ЭТП формы InventoryItemProps
        /// </summary>
        DataExchangeSetSendKmForBidding = 140,

        /// <summary>
        ///  Заполнение полей соглашений ипотечника и залогодержателя
        /// </summary>
        CreditorClaimPawnTab = 141,

        /// <summary>
        /// Блокировка счета в форме AccountProp
        /// </summary>
        DebtorAccountPropsBlockAccount = 142,

        /// <summary>
        /// Изменение даты массовой выплаты
        /// </summary>
        MassRepaymentChangeDate = 143,

        /// <summary>
        /// Открытие наймона получателей задания «Шаблонный документ»
        /// </summary>
        UserTemplateDocumentRecepients = 144,

        /// <summary>
        /// Подписать/проверить - открытие формы
        /// </summary>
        OpenSignUtil = 145,

        /// <summary>
        /// Форма встреч - Редактировать
        /// </summary>
        EditAppointment = 146,

        /// <summary>
        /// Процедура РИ переведена в РД
        /// </summary>
        MoveProcedureRItoRD = 147,

        /// <summary>
        /// Распределить по счетам кроме основного
        /// </summary>
        ClaimDistributeNotMainAccount = 148,

        /// <summary>
        /// Формирование реестра требований кредиторов
        /// </summary>
        OpenFormFormationRegisterOfCreditorsClaims = 149,

        /// <summary>
        /// Формирование пакета для РИ с неизвестными счетами
        /// </summary>
        DebtorAccountPacketRequestRIUnknownAccounts = 150,

        /// <summary>
        /// Кнопка Сведения о компании
        /// </summary>
        BtnCompanyInformation = 151,

        /// <summary>
        /// Перевод кредитора в другую очередь без документа
        /// </summary>
        MoveCreditorClaimToAnotherQueueWithoutDocument = 152,

        /// <summary>
        /// Перевод кредитора в другую очередь
        /// </summary>
        MoveCreditorClaimToAnotherQueue = 153,

        /// <summary>
        /// Распечатать реестр
        /// </summary>
        PrintRegistryOldFormat = 154,

        /// <summary>
        /// Синхронизация локальной версии
        /// </summary>
        OfflineDatabase = 155,

        /// <summary>
        /// Перечень документов ФА для организаций
        /// </summary>
        FADocForOrganizations = 156,

        /// <summary>
        /// Меню расходов из основной формы
        /// </summary>
        RegisterOutcomeFromMainToolbar = 157,

        /// <summary>
        /// Меню - Удалить операции
        /// </summary>
        DeleteAccountTransactions = 158,

        /// <summary>
        /// Загрузка ТК из Excell
        /// </summary>
        ImportCreditorClaimsFromExcel = 159,

        /// <summary>
        /// Добавить контактное лицо организации-должника
        /// </summary>
        AddDebtorContact = 160,

        /// <summary>
        /// Печать описи вложения к уведомлению о включении в реестр требований кредиторов/ к ходатайству о разрешении привлечения ассистента
        /// </summary>
        PrintInventoryAttachmentsDocument = 161,

        /// <summary>
        /// Экспорт встреч
        /// </summary>
        ExportAppointments = 162,

        /// <summary>
        /// Загрузка документа Заявление об исключении из ЕРСВ по почте
        /// </summary>
        DownloadControlPersonDocument = 163,

        /// <summary>
        /// Меню "Отчеты" п.м. Фин показатели
        /// </summary>
        ReportsTopMenuManagerFinReportClick = 164,

        /// <summary>
        ///  Форма формирования ответа, открытая из меню "Ответить как в ЕФРСБ"
        /// </summary>
        EfrsbMessageTypeFormMessageAsOnEfrsbMenuItemClicked = 165,

        /// <summary>
        ///  Форма формирования ответа, открытая из меню ответов
        /// </summary>
        EfrsbMessageTypeFormMessageMenuItemClicked = 166,

        /// <summary>
        /// Собрание кредиторов - Добавить получателя
        /// </summary>
        CreditorMeetingsAddRecepient = 167,

        /// <summary>
        /// Создать авансовый отчет
        /// </summary>
        AdvanceReport = 168,

        /// <summary>
        /// Кнопка Создать ТК при выборе строения в поле Начисление
        /// </summary>
        CreateBuildingCreditorClaimHistoryByBuildingSelect = 169,

        /// <summary>
        /// Форма для создания дубликата иска и регистрации не учитывая период
        /// </summary>
        CreateBuildingCreditorClaimHistoryFromList = 170,

        /// <summary>
        /// 'Включить свидетельство о регистрации брака'
        /// </summary>
        PacketRequestAddMarriageDocumentChecked = 171,

        /// <summary>
        /// Обновление адресов судов
        /// </summary>
        UpdateCourtAddresses = 172,

        /// <summary>
        /// Массовый вывод адресов в DBF
        /// </summary>
        ExportMailOutBySelectedProceduresOrManager = 173,

        /// <summary>
        /// Запуск утилиты восстановления БД
        /// </summary>
        StartUtilDbRepair = 174
    }
}
