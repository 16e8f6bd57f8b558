/*
 * Holds analytics labels and a shared GoogleAnalytics object. GoogleAnalyticsEventCategory and
 * GoogleAnalyticsEventAction supply the category and action strings. GoogleAnalytics keeps a
 * client identifier and program version in static fields, which start empty until SetAttributes
 * fills them. Its private send helper posts text to the Google Analytics collect endpoint through
 * WebClientWithTimeout, applies proxy settings from OBVEVO.Common.Settings when they are enabled,
 * and discards any failure.
 */
using log4net;
using System;
using System.Net;
using System.Text;

namespace OBVEVO.Analytics
{
    /// <summary>
    /// Event category names grouped by area of the program; the value itself, a Russian user-facing
    /// label, is the text that identifies the category, so editing a value changes what is recorded
    /// rather than just the code name.
    /// </summary>
    public class GoogleAnalyticsEventCategory
    {
        public const string PACKET_REQUEST = "Пакетная генерация запросов";
        public const string PACKET_WORKER = "Пакетная генерация документов по работникам";
        public const string ACCOUNT_TRANSACTIONS = "Денежные операции";
        public const string MANAGER_PROPERTIES = "Свойства управляющего";
        public const string WORKING_GROUPS = "Рабочие группы";

        public const string CONTEST_MASS = "Конкурсная масса";
        public const string ANALYSIS_DEALS = "Анализ сделок";
        public const string LIVING_WAGE = "Прожиточный минимум";
        public const string SENDING_MESSAGE_EFRSB = "Отправка сообщения на ЕФРСБ";
        public const string DOCUMENTS = "Документы";
        public const string PREVIEW_REPORT = "Превью отчета (главная форма).";

        public const string FILING_MESSAGE_EFRSB = "Подача сообщения о введении процедуры на ЕФРСБ";
        public const string POST_RUSSIAN = "Почта России";
        public const string CITIZENS_PROPERTY = "Имущество гражданина";
        public const string REGISTER_CREDITORS_CLAIMS = "Реестр требований кредиторов";
        public const string DESTINATION_MODULE = "Модуль назначения";
        public const string FINANCIAL_ANALYSIS_INDIVIDUALS = "Финансовый анализ ФЛ.";
        public const string MASS_REPAYMENT_CLAIMS = "Массовое погашение требований";
        public const string ACCOUNT_GROUP = "Учетная группа";
        public const string ACCOUNTS = "Счета";
        public const string PROCEDURE = "Процедура";
        public const string DEBTOR = "Должник";
        public const string WORKER = "Работник";
        public const string REGISTER_NEW_OUTCOME = "Регистрация нового расхода";
        public const string REGISTER_NEW_INCOME = "Регистрация нового дохода";
        public const string REGISTER_NEW_TRANSFER = "Регистрация нового переноса ДС";
        public const string PROPS_OUTCOME = "Свойства расхода";
        public const string PROPS_INCOME = "Свойства дохода";
        public const string PROPS_TRANSFER = "Свойства переноса ДС";
        public const string CLONE_OUTCOME = "Клонирование расхода";
        public const string CLONE_INCOME = "Клонирование дохода";
        public const string CLONE_TRANSFER = "Клонирование переноса ДС";
        public const string MANAGER_SIGN = "Подпись";
        //Панель (Messages)
        public const string MT_COMPLETE_TASK = "Отметить задачу как выполнена";
        public const string MT_FORCEIGNORE_TASK = "Пропустить задачу";
        public const string MT_CHECK_FEDRESURS_MESSAGE = "Проверить и получить сообщение из ЕФРСБ";
        public const string MT_GET_TASK_PROPS = "Показать свойства задачи";
        public const string MT_CLOSE_TASK_PROPS_PANEL = "Закрыть панель со свойствами задачи";
        public const string MT_PUBLISH_FEDRESURS_MESSAGE = "Запуск публикации сообщения в ЕФРСБ";
        public const string MT_PRINT_REQUEST_PACKET = "Печать пакета запросов";
        public const string MT_PRINT_BANK_REQUEST_PACKET = "Печать пакета запросов в банк";
        public const string MT_OPEN_REQUEST_PACKET = "Открыть пакет запросов в MS Word";
        public const string MT_PRINT_ENVELOPE = "Печать конвертов";
        /// <summary>
        /// Has the same value as CITIZENS_PROPERTY, so events logged under either constant carry
        /// identical category text and cannot be told apart by value.
        /// </summary>
        public const string PERSONAL_PROPERTY_SECTION = "Имущество гражданина";

        public const string FORM_MANAGER_PROCEDURE = "Свойства процедуры";
    }

    /// <summary>
    /// Event action names; CLICK and CHANGE_VALUE are generic and can pair with any category, while
    /// the remaining values describe a specific operation within one area.
    /// </summary>
    public class GoogleAnalyticsEventAction
    {
        public const string CLICK = "Click"; // Общий параметр для всех категорий событий
        public const string CHANGE_VALUE = "ChangeValue";

        public const string PACKET_REQUEST_PRINT = "Печать";
        public const string PACKET_REQUEST_EDIT = "Редактирование";
        public const string ADDING_FILE = "Добавление файла";
        public const string BUDGET = "Бюджет";
        public const string LIABILITY_INSURANCE_CONTRACT = "Договор страхования ответственности";
        public const string LIST_WORKING_GROUPS = "Список рабочих групп";
        public const string LIST_USERS = "Список пользователей";
        public const string EDIT_WORKING_GROUPS = "Изменение рабочей группы";
        public const string CONSOLIDATED_ANALYSIS_RECEIVABLES = "Сводный анализ дебиторской задолженности";
        public const string DEALS = "Сделки";
        public const string REPORT_INVALIDATION_DEAL = "Заявление о признании недействительной сделки";
        public const string CHANGES_FROM_WITH_FORM_CALCULATING_AMOUNT = "Изменения с формы расчета суммы";
        public const string CALCULATING_AMOUNT_LIVING_WAGE = "Расчет суммы прожиточного минимума";
        public const string DIRECTORY_LIVING_WAGES = "Справочник прожиточных минимумов";
        public const string EXPENSE_LIVING_WAGE = "Расход по выплате прожиточного минимума";
        public const string END_PROCEDURE_MESSAGE = "Сообщение о завершении процедуры";
        public const string SATISFACTION_APP_MESSAGE = "Сообщение об удовлетворении заявления о намерении погасить";
        public const string NOTICE_OF_COLLECTION_FROM_ARBITRATION_MANAGER = "Сообщение о взыскании с арбитражного управляющего убытков в связи с неисполнением или ненадлежащим исполнением обязанностей";
        public const string ILLEGAL_ARBITRATION_MANAGER_ACTIONS = "Сообщение о признании действий (бездействий) арбитражного управляющего незаконными";
        public const string TERMINATION_PROCEEDINGS_CASE_MESSAGE = "Сообщение о прекращении производства по делу";
        public const string DISMISSAL_ARBITRATION_MANAGER_MESSAGE = "Сообщение об отстранении арбитражного управляющего";
        public const string RELEASE_ARBITRATION_MANAGER_MESSAGE = "Сообщение об освобождении арбитражного управляющего";
        public const string NON_APPLICATION_OF_EXEMPTION_RULES_MESSAGE = "Сообщение о неприменении правил об освобождении";
        public const string GENERATING_DOCUMENTS = "Генерация документов";
        public const string ARCHIVE_DOCUMENTS = "Архив документов";
        public const string OPEN_MSWORD_PREVIEW_REPORT = "Открыть в MS Word превью отчет";

        public const string MENU_EFRSB_MESSAGE_ABOUT_INTRODUCTION_PROCEDURE = "Меню ЕФРСБ (Сообщение о введении процедуры)";
        public const string MENU_EFRSB_FILING_MESSAGE_ABOUT_INTRODUCTION = "Меню ЕФРСБ (Подача сообщения о введении)";
        public const string COMPLETION_REGISTRATION_PROCEDURE = "Завершение регистрации процедуры";
        public const string CREATE_CONSIGNMENT_POST_RUSSIAN = "Создать партию отправлений на сайте Почты России";
        public const string CREATE_FILE_POST_RUSSIAN = "Создать файл для загрузки на сайт Почты России";
        public const string OPEN_LIST_IN_EXCEL = "Открыть список в Excel";
        public const string INVENTORY_CITIZENS_PROPERTY = "Опись имущества гражданина";
        public const string DECISION_APPRAISAL_CITIZENS_PROPERTY = "Решение об оценке имущества гражданина";
        public const string WITHOUT_RIGHT_TO_VOTE_AT_MEETING_CREDITORS = "Без права голоса на собрании кредиторов";
        public const string REGISTER_CONSENT_APPOINTMENT_OF_AM = "Зарегистрировать согласие на назначение АУ";
        public const string CONSENTS_AT_DATA_MART = "Согласия на Витрине данных";
        public const string PACKET_REQUEST_SAVE_AS_PDF = "Сохранить в PDF";

        public const string PREVIEW_REPORT_ADD_MAILOUT = "Добавить в делопроизводство";

        public const string MANAGER_SIGN_LOAD = "Загрузить скан подписи";
        public const string MANAGER_SIGN_ADD = "Добавить подпись АУ";
        public const string MANAGER_SIGN_IN_DOCUMENT = "Генерация документа с подписью АУ";
        public const string MANAGER_SIGN_NOT_IN_DOCUMENT = "Генерация документа без подписи АУ";
        public const string DEBITOR_DEBT = "Дебиторская задолженность";
        public const string WORKER_ADD = "Добавить работника";
        public const string WORKER_DELETE = "Удалить работника";

        public const string PP_ADD_NEW_ITEM = "Добавить новый объект ИГ";
        public const string PP_DELETE_ITEM = "Удалить объект ИГ";
        public const string PP_ATTACH_FILE = "Добавить файл к объекту ИГ";
        public const string PP_DEATTACH_FILE = "Удалить файл из объекта ИГ";
        public const string PP_SELECT_MORTGAGEE = "Добавить залогодержателя объекта ИГ";
    }

    /// <summary>
    /// Класс для работы с Google Аналитикой
    /// </summary>
    public class GoogleAnalytics
    {
        /// <summary>
        /// Идентификатор клиента (Комбинация номера договора и идентификатора базы данных АУ)
        /// </summary>
        private static string MClientId = "";

        /// <summary>
        /// Версия программы
        /// </summary>
        private static string MVersion = "";

        /// <summary>
        /// Created lazily by Instance and then reused for the life of the process.
        /// </summary>
        private static GoogleAnalytics MInstance;

        private static log4net.ILog log = LogManager.GetLogger(typeof(GoogleAnalytics));

        /// <summary>
        /// The first call creates the object; every later call returns that same object, because
        /// MInstance is only assigned when it is null.
        /// </summary>
        public static GoogleAnalytics Instance()
        {
            if (MInstance == null)
            {
                MInstance = new GoogleAnalytics();
            }
            return MInstance;
        }

        /// <summary>
        /// Writes static fields, so the values are shared by every GoogleAnalytics object, not just
        /// the one it is called on. For example, ContractNumber "123" and DatabaseId "ab" give
        /// MClientId "123_ab"; a null part concatenates as empty, so a null ContractNumber gives
        /// "_ab".
        /// </summary>
        public void SetAttributes(string Version, string ContractNumber, string DatabaseId)
        {
            MClientId = ContractNumber + "_" + DatabaseId;
            MVersion = Version;
        }

        public void SendScreen(string FormName)
        {
        }

        public void SendAction(string EventCategory, string EventAction, string EventLabels)
        {
        }

        public void SendAction(string EventCategory, string EventAction)
        {
        }

        /// <summary>
        /// Sends Content.ToString() as the request body, so the caller must pass a value whose
        /// string form is already a URL-encoded form body. No exception leaves this method: proxy
        /// errors are logged, and all other errors are silently dropped.
        /// </summary>
        private static void send(object Content)
        {
            try
            {
                string text = string.Empty;
                // Universal Analytics measurement endpoint that receives the form-encoded hit.
                string url = "https://www.google-analytics.com/collect"; // Google Analytics URL (v1)
                // The using block disposes the client after the single upload; the subclass limits
                // each request to the timeout it sets.
                using (System.Net.WebClient client = new WebClientWithTimeout())
                {
                    try
                    {
                        // Settings are read on every call, so proxy changes apply to the next send
                        // without restarting.
                        if (OBVEVO.Common.Settings.Instance.AUseProxy)
                        {
                            System.Net.WebProxy proxy = new System.Net.WebProxy(OBVEVO.Common.Settings.Instance.AProxyServer,
                                                                                OBVEVO.Common.Settings.Instance.AProxyPort);
                            // Credentials are attached only when a login is configured; with an
                            // empty login the proxy is used without explicit credentials.
                            if (OBVEVO.Common.Settings.Instance.AProxyLogin != string.Empty)
                            {
                                proxy.Credentials = new System.Net.NetworkCredential(OBVEVO.Common.Settings.Instance.AProxyLogin,
                                                                                      OBVEVO.Common.Settings.Instance.AProxyPassword);
                                proxy.UseDefaultCredentials = false;
                            }
                            client.Proxy = proxy;
                        }
                    }
                    catch (Exception exp)
                    {
                        // After logging, execution continues and the request is still sent; if the
                        // failure happened before the proxy was assigned, the client keeps its
                        // default proxy.
                        log.ErrorFormat("GoogleAnalytics, Ошибка настройки прокси для запроса: {0}", exp.Message);
                    }
                    // UTF-8 encoding is needed so Cyrillic category and action labels in the body
                    // are sent as valid bytes.
                    client.Encoding = System.Text.Encoding.UTF8;
                    // Declares the body as form data, the format the collect endpoint parses.
                    client.Headers[System.Net.HttpRequestHeader.ContentType] = "application/x-www-form-urlencoded";
                    // UploadString with no method argument issues a POST and blocks the calling
                    // thread until the response arrives or the 3-second timeout throws, which the
                    // outer catch then swallows.
                    client.UploadString(url, Content.ToString());
                }
            }
            catch (Exception)
            {
                //В любом случае, он не критичен для пользователя. Просто снизится объем статистики.
            }
        }
    }

    /// <summary>
    /// Перегруженный класс для работы с WebClient.
    /// </summary>
    public class WebClientWithTimeout : WebClient
    {
        /// <summary>
        /// Every request this client creates passes through here, so the timeout applies to all of
        /// its calls, not just analytics.
        /// </summary>
        protected override WebRequest GetWebRequest(Uri address)
        {
            WebRequest wr = base.GetWebRequest(address);
            // Timeout is in milliseconds, so 3000 means 3 seconds; it governs synchronous calls
            // such as UploadString.
            wr.Timeout = 3000; // Таймаут 3 секунды
            return wr;
        }
    }
}
