namespace Api
{
    /// <summary>
    /// User action and tracking event names. The string values are what gets recorded, so renaming
    /// a constant is safe but changing its value is not.
    /// </summary>
    public class UiCommandNames
    {
        #region Поля

        /// <summary>
        ///  Действие пользователя - одинарный щелчок мышью.
        /// </summary>
        public const string ClickCommand = "Click";
        /// <summary>
        ///  Действие пользователя - при смене ячейки/строки.
        /// </summary>
        public const string ChangeValueCommand = "ChangeValue";
        /// <summary>
        ///  Отметка события трекинга.
        /// </summary>
        public const string Print = "Печать";
        /// <summary>
        /// Отметка события трекинга.
        /// </summary>
        public const string Editing = "Редактирование";
        /// <summary>
        ///  Отметка события трекинга.
        /// </summary>
        public const string AddFile = "Добавление файла";
        /// <summary>
        ///  Бюджет.
        /// </summary>
        public const string Budget = "Бюджет";
        /// <summary>
        ///  Договор страхования ответственности.
        /// </summary>
        public const string LiabilityInsuranceContract = "Договор страхования ответственности";
        /// <summary>
        ///  Список рабочих групп.
        /// </summary>
        public const string WorkingGroupList = "Список рабочих групп";
        /// <summary>
        ///  Список пользователей.
        /// </summary>
        public const string UserList = "Список пользователей";
        /// <summary>
        ///  Изменение рабочей группы.
        /// </summary>
        public const string ChangeWorkingGroup = "Изменение рабочей группы";
        /// <summary>
        /// Names without XML comments follow the same rule: the value is the recorded label.
        /// </summary>
        public const string ReceivablesSummaryAnalysis = "Сводный анализ дебиторской задолженности";
        public const string Transactions = "Сделки";
        public const string InvalidTransactionClaim = "Заявление о признании недействительной сделки";
        public const string AmountCalculationFormChanges = "Изменения с формы расчета суммы";
        public const string SubsistenceCalculation = "Расчет суммы прожиточного минимума";
        /// <summary>
        ///  Справочник прожиточных минимумов.
        /// </summary>
        public const string SubsistenceDirectory = "Справочник прожиточных минимумов";
        public const string SubsistencePaymentExpense = "Расход по выплате прожиточного минимума";
        public const string ProcedureCompletionMessage = "Сообщение о завершении процедуры";
        /// <summary>
        ///  Сообщение об удовлетворении заявления о намерении погасить.
        /// </summary>
        public const string IntentToRepaySatisfiedMessage = "Сообщение об удовлетворении заявления о намерении погасить";
        /// <summary>
        ///  Сообщение о взыскании с арбитражного управляющего убытков в связи с неисполнением или ненадлежащим исполнением обязанностей.
        /// </summary>
        public const string ManagerDamagesMessage = "Сообщение о взыскании с арбитражного управляющего убытков в связи с неисполнением или ненадлежащим исполнением обязанностей";
        /// <summary>
        ///  Сообщение о признании действий (бездействий) арбитражного управляющего незаконными.
        /// </summary>
        public const string ManagerActionsUnlawfulMessage = "Сообщение о признании действий (бездействий) арбитражного управляющего незаконными";
        /// <summary>
        ///  Сообщение о прекращении производства по делу.
        /// </summary>
        public const string CaseTerminationMessage = "Сообщение о прекращении производства по делу";
        /// <summary>
        ///  Сообщение об отстранении арбитражного управляющего.
        /// </summary>
        public const string ManagerRemovalMessage = "Сообщение об отстранении арбитражного управляющего";
        /// <summary>
        ///  Сообщение об освобождении арбитражного управляющего.
        /// </summary>
        public const string ManagerReleaseMessage = "Сообщение об освобождении арбитражного управляющего";
        /// <summary>
        ///  Сообщение о неприменении правил об освобождении.
        /// </summary>
        public const string ReleaseRulesNotAppliedMessage = "Сообщение о неприменении правил об освобождении";
        /// <summary>
        /// Генерация документов.
        /// </summary>
        public const string GenerateDocuments = "Генерация документов";
        /// <summary>
        /// Архив документов.
        /// </summary>
        public const string DocumentArchive = "Архив документов";
        /// <summary>
        /// Открыть в MS Word превью отчет.
        /// </summary>
        public const string OpenReportPreviewInWord = "Открыть в MS Word превью отчет";
        /// <summary>
        /// Меню ЕФРСБ (сообщение о введении процедуры).
        /// </summary>
        public const string EfrsbMenuProcedureIntroduction = "Меню ЕФРСБ (Сообщение о введении процедуры)";
        /// <summary>
        /// Меню ЕФРСБ (подача сообщения о введении).
        /// </summary>
        public const string EfrsbMenuSubmitIntroduction = "Меню ЕФРСБ (Подача сообщения о введении)";
        /// <summary>
        /// Завершение регистрации процедуры.
        /// </summary>
        public const string CompleteProcedureRegistration = "Завершение регистрации процедуры";
        /// <summary>
        /// Создать партию отправлений на сайте Почты России.
        /// </summary>
        public const string CreateMailingBatch = "Создать партию отправлений на сайте Почты России";
        /// <summary>
        /// Создать файл для загрузки на сайт Почты России.
        /// </summary>
        public const string CreateMailUploadFile = "Создать файл для загрузки на сайт Почты России";
        /// <summary>
        /// Открыть список в Excel.
        /// </summary>
        public const string OpenListInExcel = "Открыть список в Excel";
        public const string CitizenPropertyInventory = "Опись имущества гражданина";
        public const string CitizenPropertyValuationDecision = "Решение об оценке имущества гражданина";
        /// <summary>
        ///  Без права голоса на собрании кредиторов.
        /// </summary>
        public const string NoVoteAtCreditorsMeeting = "Без права голоса на собрании кредиторов";
        /// <summary>
        ///  Зарегистрировать согласие на назначение АУ.
        /// </summary>
        public const string RegisterAppointmentConsent = "Зарегистрировать согласие на назначение АУ";
        /// <summary>
        ///  Согласия на Витрине данных.
        /// </summary>
        public const string DataShowcaseConsents = "Согласия на Витрине данных";
        /// <summary>
        ///  Сохранить в PDF.
        /// </summary>
        public const string SaveAsPdf = "Сохранить в PDF";
        /// <summary>
        ///  Добавить в делопроизводство.
        /// </summary>
        public const string AddToRecordKeeping = "Добавить в делопроизводство";
        /// <summary>
        ///  Загрузить скан подписи.
        /// </summary>
        public const string UploadSignatureScan = "Загрузить скан подписи";
        /// <summary>
        ///  Добавить подпись АУ.
        /// </summary>
        public const string AddManagerSignature = "Добавить подпись АУ";
        /// <summary>
        ///  Генерация документа с подписью АУ.
        /// </summary>
        public const string GenerateSignedDocument = "Генерация документа с подписью АУ";
        /// <summary>
        ///  Генерация документа без подписи АУ.
        /// </summary>
        public const string GenerateUnsignedDocument = "Генерация документа без подписи АУ";
        /// <summary>
        ///  Дебиторская задолженность.
        /// </summary>
        public const string Receivables = "Дебиторская задолженность";
        /// <summary>
        ///  Добавить работника.
        /// </summary>
        public const string AddEmployee = "Добавить работника";
        /// <summary>
        ///  Удалить работника.
        /// </summary>
        public const string RemoveEmployee = "Удалить работника";
        /// <summary>
        ///  Добавить новый объект ИГ.
        /// </summary>
        public const string AddCitizenAsset = "Добавить новый объект ИГ";
        /// <summary>
        ///  Удалить ИГ объект.
        /// </summary>
        public const string RemoveCitizenAsset = "Удалить объект ИГ";
        /// <summary>
        ///  Добавить файл к объекту ИГ.
        /// </summary>
        public const string AddFileToCitizenAsset = "Добавить файл к объекту ИГ";
        /// <summary>
        ///  Удалить файл из объекта ИГ.
        /// </summary>
        public const string RemoveFileFromCitizenAsset = "Удалить файл из объекта ИГ";
        /// <summary>
        ///  Добавить залогодержателя объекта ИГ.
        /// </summary>
        public const string AddCitizenAssetPledgee = "Добавить залогодержателя объекта ИГ";

        #endregion
    }
}
