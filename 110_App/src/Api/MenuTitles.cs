/*
 * Gathers titles of screens, menus and commands as public string constants.
 */
namespace Api
{
    /// <summary>
    /// Because these are const, each value is copied into every assembly that uses it when that
    /// assembly is compiled. A changed text therefore takes effect elsewhere only after those
    /// assemblies are rebuilt.
    /// </summary>
    public class MenuTitles
    {
        #region Поля

        /// <summary>
        /// The titles are grouped loosely: general sections first, then cash-operation dialogs,
        /// task actions and printing commands. Their order has no effect on the values.
        /// </summary>
        public const string RequestBatchGeneration = "Пакетная генерация запросов";
        public const string WorkerDocumentBatchGeneration = "Пакетная генерация документов по работникам";
        public const string CashOperations = "Денежные операции";
        public const string ManagerProperties = "Свойства управляющего";
        public const string WorkingGroups = "Рабочие группы";
        public const string BankruptcyEstate = "Конкурсная масса";
        public const string TransactionAnalysis = "Анализ сделок";
        public const string SubsistenceMinimum = "Прожиточный минимум";
        public const string SendEfrsbMessage = "Отправка сообщения на ЕФРСБ";
        public const string Documents = "Документы";
        /// <summary>
        /// This value ends with a period, as does IndividualFinancialAnalysis, so any exact
        /// comparison against it must include the period.
        /// </summary>
        public const string MainFormReportPreview = "Превью отчета (главная форма).";
        public const string SubmitProcedureIntroductionMessage = "Подача сообщения о введении процедуры на ЕФРСБ";
        public const string RussianPost = "Почта России";
        /// <summary>
        /// CitizenProperty and CitizenPropertyObjects hold identical text, so comparing by value
        /// cannot tell which constant supplied it.
        /// </summary>
        public const string CitizenProperty = "Имущество гражданина";
        public const string CreditorClaimsRegister = "Реестр требований кредиторов";
        public const string AppointmentModule = "Модуль назначения";
        public const string IndividualFinancialAnalysis = "Финансовый анализ ФЛ.";
        public const string MassClaimRepayment = "Массовое погашение требований";
        public const string AccountingGroup = "Учетная группа";
        public const string Accounts = "Счета";
        public const string Procedure = "Процедура";
        public const string Debtor = "Должник";
        public const string Employee = "Работник";
        /// <summary>
        /// The registration, properties and cloning titles come in parallel groups of three, one
        /// each for expense, income and the transfer abbreviated ДС.
        /// </summary>
        public const string NewExpenseRegistration = "Регистрация нового расхода";
        public const string NewIncomeRegistration = "Регистрация нового дохода";
        public const string NewCashTransferRegistration = "Регистрация нового переноса ДС";
        public const string ExpenseProperties = "Свойства расхода";
        public const string IncomeProperties = "Свойства дохода";
        public const string CashTransferProperties = "Свойства переноса ДС";
        public const string CloneExpense = "Клонирование расхода";
        public const string CloneIncome = "Клонирование дохода";
        public const string CloneCashTransfer = "Клонирование переноса ДС";
        public const string Signature = "Подпись";
        public const string MarkTaskDone = "Отметить задачу как выполнена";
        public const string SkipTask = "Пропустить задачу";
        public const string CheckAndFetchEfrsbMessage = "Проверить и получить сообщение из ЕФРСБ";
        public const string ShowTaskProperties = "Показать свойства задачи";
        public const string CloseTaskPropertiesPanel = "Закрыть панель со свойствами задачи";
        public const string StartEfrsbPublication = "Запуск публикации сообщения в ЕФРСБ";
        public const string PrintRequestBatch = "Печать пакета запросов";
        public const string PrintRequestBatchToBank = "Печать пакета запросов в банк";
        public const string OpenRequestBatchInWord = "Открыть пакет запросов в MS Word";
        public const string PrintEnvelopes = "Печать конвертов";
        public const string CitizenPropertyObjects = "Имущество гражданина";
        public const string ProcedureProperties = "Свойства процедуры";

        #endregion
    }
}
