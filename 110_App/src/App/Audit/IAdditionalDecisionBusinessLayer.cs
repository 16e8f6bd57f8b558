using DataSync;
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace App.Audit
{
    /// <summary>
    /// Методы учета взыскателей в дополнительном порядке
    /// </summary>
    public interface ICalculationService
    {
        /// <summary>
        /// Инициализация
        /// </summary>
        void Reset();
        /// <summary>
        /// Загрузка списка взыскателей-заявителей 
        /// </summary>
        /// <param name="pageNumber">Номер страницы</param>
        /// <param name="pageSize">Размер страницы</param>
        /// <param name="searchText">Строка для поиска по номеру дела или по ФС данных заявителя</param>
        /// <param name="debtorId">ИД должника для строгого поиска</param>
        /// <param name="dateFrom">Дата с которой необходимо фильтровать регистрацию взыскателей по заявлениям</param>
        /// <param name="dateTo">Дата по которую необходимо фильтровать регистрацию взыскателей по заявлениям</param>
        /// <returns>Список взыскателей-заявителей</returns>
        global::DataSync.DebtorTable Calculate(int pageNumber, int pageSize, string searchText, Guid? debtorId, DateTime? dateFrom, DateTime? dateTo);
        /// <summary>
        /// Получение количества взыскателей
        /// </summary>
        /// <param name="searchText">Строка для поиска по номеру дела или по ФС данных заявителя</param>
        /// <param name="debtorId">ИД должника для строгого поиска</param>
        /// <param name="dateFrom">Дата с которой необходимо фильтровать регистрацию взыскателей по заявлениям</param>
        /// <param name="dateTo">Дата по которую необходимо фильтровать регистрацию взыскателей по заявлениям</param>
        int CountMatches(string searchText, Guid? debtorId, DateTime? dateFrom, DateTime? dateTo);
    }

    /// <summary>
    /// Методы по работе с заявлениями о применении дополнительного порядка
    /// </summary>
    public interface IFormService
    {

        /// <summary>
        /// Инициализация текущего объекта
        /// </summary>
        global::DataSync.DebtorTable.DebtorRow ShowForm(Form owner, string title = "");
        /// <summary>
        /// Выбор шаблона печати для заявления, состава семьи
        /// </summary>
        string Translate(string debtorName);
        /// <summary>
        /// Сохранение шаблона печати перед закрытием формы
        /// </summary>
        void Save(string documentCode);
        /// <summary>
        /// Сохранение пути печати
        /// </summary>
        void Remove(string path);

        /// <summary>
        /// Работа с UI
        /// </summary>
        bool IsEnabled { get; }
    }

    /// <summary>
    /// Фабрика создания объектов
    /// </summary>
    internal interface IDocumentSession
    {
        /// <summary>
        /// Доступ к соединению
        /// </summary>
        IDbConnection Connection { get; }

        /// <summary>
        /// Record store used by this session to save, update and resolve bank contact collections
        /// by key.
        /// </summary>
        IRecordStore Store { get; }
        /// <summary>
        /// Ид текущего пользователя
        /// </summary>
        Guid SessionId { get; }
        /// <summary>
        /// ид родительского окна
        /// </summary>
        Guid TenantId { get; }

        /// <summary>
        /// Identifier of the user the session runs under, kept apart from SessionId and TenantId.
        /// </summary>
        Guid UserId { get; }
        /// <summary>
        /// Разрешен ли просмотр баланса сбербанка
        /// </summary>
        bool IsReadOnly { get; }
        /// <summary>
        /// Признак, что необходимо остановиться на этапе выбора заявителя и отправить документ
        /// </summary>
        bool IsDirty { get; }
        /// <summary>
        /// Родительское окно
        /// </summary>
        Form ActiveForm { get; }
        /// <summary>
        /// Прав доступа к файловому архиву
        /// </summary>
        global::App.Shared.b CurrentSettings { get; }
        /// <summary>
        /// Провайдер работы с файл архивом
        /// </summary>
        global::CreditorRegistry.AccountSet CurrentMode { get; set; }
        /// <summary>
        /// Провайдер работы с файл архивом
        /// </summary>
        global::CreditorRegistry.BankContactCollection Selection { get; set; }
    }

    /// <summary>
    /// Фабрика создания объектов
    /// </summary>
    public interface IRecordStore
    {
        /// <summary>
        /// Saves a bank contact collection under the given key; Update below takes the same
        /// arguments for a key that already has one.
        /// </summary>
        void Save(Guid id, global::CreditorRegistry.BankContactCollection contacts);
        /// <summary>
        /// Replaces the contacts stored under the given key.
        /// </summary>
        void Update(Guid id, global::CreditorRegistry.BankContactCollection contacts);
        /// <summary>
        /// Получение файл архива по ключу заявления
        /// </summary>
        Guid Resolve(Guid id);
        /// <summary>
        /// Загрузка списка версий
        /// </summary>
        System.Collections.Generic.Dictionary<Guid, int> LoadMap(Guid id);
    }

    /// <summary>
    /// Методы работы с товарными знаками
    /// </summary>
    public interface IDebtorProfile
    {
        /// <summary>
        /// Получение списка выданных доверенностей
        /// </summary>
        System.Collections.ObjectModel.ObservableCollection<global::App.Sync.BuildingRepaymentItem> Entries { get; set; }
        /// <summary>
        /// Ид должника
        /// </summary>
        Guid? DebtorId { get; set; }
        /// <summary>
        /// ФС должника
        /// </summary>
        string Label { get; set; }
        /// <summary>
        /// Дата регистрации с
        /// </summary>
        DateTime? CreatedOn { get; set; }
        /// <summary>
        /// Дата регистрации по
        /// </summary>
        DateTime? ModifiedOn { get; set; }
        /// <summary>
        /// Поиск доверенностей
        /// </summary>
        void Refresh();
    }

    /// <summary>
    /// Контроллер регистрации отправки письма
    /// </summary>
    public interface IRecordDialogService
    {
        /// <summary>
        /// Провести регистрацию отправки письма
        /// </summary>
        global::Accounts.ReportModel SelectRecord(Guid debtorId, Guid recordId, IWin32Window owner = null);
    }

    /// <summary>
    /// Бизнес логика юридических процедур
    /// </summary>
    public interface IDebtorService
    {
        /// <summary>
        /// Инициализация текущего объекта
        /// </summary>
        global::DataSync.DebtorTable.DebtorRow OpenDebtor(Guid debtorId, Guid procedureId, string title = null, IWin32Window owner = null);
        /// <summary>
        /// Получение юридической процедуры
        /// </summary>
        IFormService GetDebtorForm(Guid debtorId, Guid procedureId);
        /// <summary>
        /// Возвращает список идентификаторов расчетов
        /// </summary>
        /// <returns>Список идентификаторов расчетов</returns>
        System.Collections.Generic.IDictionary<string, gartaro.datamart.Client.SubLevelBase> GetSubLevels();
        /// <summary>
        /// Сохранение данных по доходам, расходам участников процедуры
        /// </summary>
        /// <param name="info">Информация о доходах и расходах участников процедуры</param>
        OBVEVO.Domain.Debtor.DebtorLivingWageInfo CalculateLivingWage(OBVEVO.Domain.Debtor.DebtorLivingWageInfo info);
        /// <summary>
        /// Returns text for the same living wage info that CalculateLivingWage takes and returns.
        /// </summary>
        string FormatLivingWage(OBVEVO.Domain.Debtor.DebtorLivingWageInfo info);
        /// <summary>
        /// Возможность/невозможность просмотра/печати документа, сформированного на основании данных по доходам
        /// </summary>
        bool IsLocked { get; }
        /// <summary>
        /// Текущее соединение
        /// </summary>
        IDbConnection Connection { get; }
        /// <summary>
        /// Проверка на то, пришел запрос на локальную или удаленную БД
        /// </summary>
        /// <param name="owner">Родительсовское окно</param>
        /// <returns>True при локальном использовании</returns>
        bool CanClose(Form owner);
        /// <summary>
        /// Получение информации для формирование документов ефрсб и ФнС
        /// </summary>
        OBVEVO.Domain.PacketRequest.PreambleParams BuildPreamble(Guid debtorId, Guid procedureId, Guid documentId);
        /// <summary>
        /// Получение открытия экрана разделенного
        /// </summary>
        void SaveToPath(string debtorCode, OBVEVO.Domain.SaveToPathDocument.SaveToPathPermissionFund permission, System.Action<string> onSaved = null);
        /// <summary>
        /// Sends the outgoing mail described by the given mail info.
        /// </summary>
        void SendMail(OBVEVO.Domain.Mails.MailOutInfo mail);
    }

    /// <summary>
    /// Фабрика классов
    /// </summary>
    public interface IStatisticsProvider
    {
        /// <summary>
        /// Доступ к процедуре общедоступности опубликоанной информации
        /// </summary>
        OBVEVO.Domain.Interfaces.IDataMartStatistic GetStatistics();
        /// <summary>
        /// Получение состава семьи супруга
        /// </summary>
        global::App.Bridge.SpouseDocumentStore AddSpouse(OBVEVO.Domain.DebtorFamily.Spouse.Spouse spouse);
    }
}
namespace App.Messages
{
    /// <summary>
    /// Методы работы с заявкой на создание протокола собрания
    /// </summary>
    internal interface ICancellableOperation
    {
        /// <summary>
        /// Событие - передача сообщения о завершении процесса выполнения
        /// </summary>
        System.Action<string> StatusChanged { set; }
        /// <summary>
        /// Событие - передача сообщения о завершении с ошибками
        /// </summary>
        System.Action<string> StatusChanged2 { set; }
        /// <summary>
        /// Событие - передача сообщения о прерывании процесса выполнения
        /// </summary>
        System.Action<string> ErrorRaised { set; }
        /// <summary>
        /// Событие - передача сообщения В ЛОГ, не завершающее процесс выполнения
        /// </summary>
        System.Action<string> ErrorRaised2 { set; }
        /// <summary>
        /// Создание протокола
        /// </summary>
        void Execute(System.Threading.CancellationTokenSource cancellation = null);
    }

    /// <summary>
    /// Методы работы с представителями кредиторов
    /// </summary>
    public interface ICreditorRepresentativeRepository
    {
        /// <summary>
        /// Добавление представителя
        /// </summary>
        Guid Insert(OBVEVO.Domain.CreditorMeetings.CreditorRepresentative representative, IDbTransaction transaction);
        /// <summary>
        /// Получение всего представителей кредиторов.
        /// </summary>
        /// <param name="creditorId">Ключ кредитора</param>
        /// <returns>Получение всего представителей кредиторов</returns>
        System.Collections.Generic.IList<OBVEVO.Domain.CreditorMeetings.CreditorRepresentative> GetByDebtor(Guid creditorId);
        /// <summary>
        /// Representatives looked up by a single key, next to GetByDebtor, which also takes one
        /// key.
        /// </summary>
        System.Collections.Generic.IList<OBVEVO.Domain.CreditorMeetings.CreditorRepresentative> GetByCreditor(Guid id);
        /// <summary>
        /// Получение всего представителей кредиторов.
        /// </summary>
        /// <param name="creditorId">Ключ кредитора</param>
        /// <param name="registerId">Ключ докуемента реестра кредиторов</param>
        /// <returns>Получение всего представителей кредиторов</returns>
        System.Collections.Generic.IList<OBVEVO.Domain.CreditorMeetings.CreditorRepresentative> GetByMeeting(Guid creditorId, Guid registerId);
        /// <summary>
        /// Same arguments as GetByMeeting, a creditor key and a register document key, narrowed
        /// further by role.
        /// </summary>
        System.Collections.Generic.IList<OBVEVO.Domain.CreditorMeetings.CreditorRepresentative> GetByMeetingAndRole(Guid creditorId, Guid registerId);
        /// <summary>
        /// Обновление информации о представителе
        /// </summary>
        bool Update(OBVEVO.Domain.CreditorMeetings.CreditorRepresentative representative, IDbTransaction transaction);
        /// <summary>
        /// Удаление информации о представителе
        /// </summary>
        bool Remove(Guid id, IDbTransaction transaction);
    }

    /// <summary>
    /// Методы работа с паспортами
    /// </summary>
    public interface IErrorReporter
    {
        /// <summary>
        /// Подключение к базе данных
        /// </summary>
        IDbConnection Connection { get; }
        /// <summary>
        /// Запрос по нередактированному.
        /// </summary>
        MessageInfo2 Dispatch(CreditorClaim claim, IDbConnection connection, System.Windows.Forms.IWin32Window owner = null);
        /// <summary>
        /// Сохранение информации о паспорте.
        /// </summary>
        bool TryProcess(CreditorClaim claim, System.Windows.Forms.IWin32Window owner = null);
        /// <summary>
        /// Reports an error message together with its exception, optionally over an owner window;
        /// it returns nothing, so callers get no result back.
        /// </summary>
        void ReportError(string message, Exception exception, System.Windows.Forms.IWin32Window owner = null);
    }

    /// <summary>
    /// Методы работы с интернет сайтом ФНП
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    internal interface IAsyncTextService
    {
        /// <summary>
        /// Получение id последней отправленной заявки
        /// </summary>
        System.Threading.Tasks.Task<string> GetTextAsync();
        /// <summary>
        /// Обновление признака - завершенности распределения заявки внутри СРО
        /// </summary>
        System.Threading.Tasks.Task<string> GetTextAsync(string requestId);
        /// <summary>
        /// Загрузка заявки по ключу и сохранение ее вд в файл
        /// </summary>
        /// <param name="requestId">Ключ заявки на сайте Фнп</param>
        /// <returns>True, если элемент не пуст. False, если заявки с таким ключом не существует.</returns>
        System.Threading.Tasks.Task<bool> ValidateTextAsync(string requestId);
        /// <summary>
        /// Отправка файла на сайт фнп
        /// </summary>
        /// <param name="filePath">Путь к файлу который надо отправить на сервер ФНП</param>
        System.Threading.Tasks.Task<string> TranslateTextAsync(string filePath);
        /// <summary>
        /// Удаление файла заявления с ФНП
        /// </summary>
        System.Threading.Tasks.Task InitializeAsync();
        /// <summary>
        /// Удаление заявки с ФНП
        /// </summary>
        System.Threading.Tasks.Task SaveTextAsync(string requestId);
        /// <summary>
        /// Перевод статуса заявки в каталоге заявок ФНП в состояние - Рассматривается
        /// </summary>
        /// <param name="requestId">Идентификатор запроса в каталоге заявок ФНП</param>
        /// <returns>Текст сообщения о выполнении опреации(статус ответа)</returns>
        System.Threading.Tasks.Task DeleteTextAsync(string requestId);
        /// <summary>
        /// Перевод статуса заявки в каталоге заявок ФНП в состояние - Отработан
        /// </summary>
        /// <param name="requestId">Идентификатор запроса в каталоге заявок ФНП</param>
        /// <returns>Текст сообщения о выполнении опреации(статус ответа)</returns>
        System.Threading.Tasks.Task ArchiveTextAsync(string requestId);
        /// <summary>
        /// Получение идентификатора решения (протокола определения) в каталоге сообщений ФНП
        /// </summary>
        /// <param name="requestId">Идентификатор запроса в каталоге сообщений</param>
        /// <returns>Идентификатор решения (протокола определения) в каталоге сообщений ФНП</returns>
        System.Threading.Tasks.Task<string> LoadTextAsync(string requestId);
        /// <summary>
        /// Возвращает путь к загруженному файлу-решения арбитражного суда для таблицы решений арбитражных судов
        /// </summary>
        /// <param name="decisionId">Идентификатор решения в каталоге сообщений</param>
        /// <returns>Путь к загруженному файлу-решения арбитражного суда для таблицы решений арбитражных судов</returns>
        System.Threading.Tasks.Task<string> ConvertTextAsync(string decisionId);
        /// <summary>
        /// Возвращает путь к загруженному файлу сообщения для таблицы исходящих сообщений
        /// </summary>
        /// <param name="decisionId">Идентификатор решения в каталоге сообщений</param>
        /// <returns>Путь к загруженному файлу сообщения для таблицы исходящих сообщений</returns>
        System.Threading.Tasks.Task<string> FormatTextAsync(string decisionId);
    }

    /// <summary>
    /// Методы забора документов, для различных целей.
    /// </summary>
    public interface IMemberQueryService
    {
        /// <summary>
        /// Получение бюллетеней голосований на собрании.
        /// </summary>
        /// <param name="meetingId">Ключ собрания</param>
        /// <returns>Бюллетени голосований на собрании.</returns>
        System.Collections.Generic.IList<OBVEVO.Domain.CreditorMeetings.Member.VoteMember> GetVoteMembers(Guid meetingId, System.Nullable<DateTime> date = default);
        /// <summary>
        /// Получение бюллетеней участников о проведении собрания.
        /// </summary>
        /// <param name="meetingId">Ключ собрания</param>
        /// <returns>Бюллетени участников о проведении собрания.</returns>
        System.Collections.Generic.IList<OBVEVO.Domain.CreditorMeetings.Member.NotifyMember> GetNotifyMembers(Guid meetingId, System.Nullable<DateTime> date = default);
        /// <summary>
        /// Получение заявлений о включении требования о возврате задатка
        /// </summary>
        /// <param name="meetingId">Ключ собрания</param>
        /// <returns>Заявления о включении требования о возврате задатка</returns>
        System.Collections.Generic.IList<OBVEVO.Domain.CreditorMeetings.Claim.ClaimGroup> GetClaimGroups(Guid meetingId, System.Nullable<DateTime> date = default);
    }

    /// <summary>
    /// Тип подключения
    /// </summary>
    internal enum MeetingPhase
    {
        /// <summary>
        /// не определено
        /// </summary>
        Draft,
        /// <summary>
        /// Локальное
        /// </summary>
        DraftLegacy,
        /// <summary>
        /// Удаленное
        /// </summary>
        Open,
        /// <summary>
        /// Each phase comes in a plain and a Legacy form, so code that checks one phase must also
        /// check its Legacy form.
        /// </summary>
        OpenLegacy,
        /// <summary>
        /// Closed and ClosedLegacy are the last values, so an ordinal comparison against them
        /// covers every other phase.
        /// </summary>
        Closed,
        /// <summary>
        /// No explicit numbers are given, so members count from zero in the order listed; inserting
        /// a member shifts every stored value after it.
        /// </summary>
        ClosedLegacy,
    }

    /// <summary>
    /// Values count from zero in the order listed; Failure is the only outcome with no Legacy form.
    /// </summary>
    public enum ResultCode
    {
        /// <summary>
        /// Success is the default (zero) value, so an unset ResultCode reads as success.
        /// </summary>
        Success,
        /// <summary>
        /// Plain and Legacy forms must be treated alike when testing for success or warning.
        /// </summary>
        SuccessLegacy,
        /// <summary>
        /// Warning sits between the success values and Failure.
        /// </summary>
        Warning,
        /// <summary>
        /// Legacy form of Warning.
        /// </summary>
        WarningLegacy,
        /// <summary>
        /// The highest value; it has no Legacy form.
        /// </summary>
        Failure,
    }

    /// <summary>
    /// Методы заузки документов собрания.
    /// </summary>
    /// <typeparam name="TDataSet">Класс документов</typeparam>
    public interface IDataSetLoader<TDataSet> where TDataSet : System.Data.DataSet
    {
        /// <summary>
        /// Получение всех документов собрания.
        /// </summary>
        /// <param name="meetingId">Ключ собрания</param>
        /// <returns>Документы собрания.</returns>
        TDataSet Load(Guid meetingId, System.Nullable<DateTime> date = default);
    }

    /// <summary>
    /// Методы работы с представителем по регистру представителей.
    /// </summary>
    public interface ICreditorRepresentativeService
    {
        /// <summary>
        /// Получение представителя
        /// </summary>
        System.Collections.Generic.IList<OBVEVO.Domain.CreditorMeetings.CreditorRepresentative> GetRepresentatives(Guid creditorId, Guid registerId);
        /// <summary>
        /// Регистрация представителя
        /// </summary>
        OBVEVO.Domain.CreditorMeetings.CreditorRepresentativeRegister RegisterRepresentative(OBVEVO.Domain.CreditorMeetings.CreditorRepresentativeRegister register, Guid creditorId, Guid registerId);
        /// <summary>
        /// Аннулирование информации о представителе
        /// </summary>
        bool IsValid(OBVEVO.Domain.CreditorMeetings.CreditorRepresentative representative);
        /// <summary>
        /// Checks for an entry by key alone, whereas IsValid takes a whole representative.
        /// </summary>
        bool Exists(Guid id);
    }

    /// <summary>
    /// Методы работа с директорией отправки
    /// </summary>
    internal interface IValueValidator<T>
    {
        /// <summary>
        /// Признак отправки
        /// </summary>
        string ErrorMessage { get; }
        /// <summary>
        /// Создание человеко-понятного имени папки
        /// </summary>
        string HelpText { get; }
        /// <summary>
        /// отправка одного документа
        /// </summary>
        bool IsValid(T item);
        /// <summary>
        /// Отрпавка множества файлов
        /// </summary>
        bool IsValid(System.Collections.Generic.IList<T> items);
    }
}
namespace Contacts
{
    /// <summary>
    /// Тип подключения
    /// </summary>
    internal enum ProcessStatus
    {
        /// <summary>
        /// не определено
        /// </summary>
        Queued = 5,
        /// <summary>
        /// Локальное
        /// </summary>
        Running = 6,
        /// <summary>
        /// Удаленное
        /// </summary>
        Paused = 7,
        /// <summary>
        /// Explicit numbers start at 5; stored or transmitted values depend on them, so keep them
        /// when reordering.
        /// </summary>
        Resumed = 8,
        /// <summary>
        /// Completed, Cancelled and Failed follow Resumed, in that order.
        /// </summary>
        Completed = 9,
        /// <summary>
        /// The value 10 sits between Completed and Failed.
        /// </summary>
        Cancelled = 10,
        /// <summary>
        /// The highest value, 11; a new status must take a number not used above.
        /// </summary>
        Failed = 11,
    }
}
namespace App.Data5
{
    /// <summary>
    /// Members count from zero in the order listed; each tier except Enterprise has a Legacy form
    /// right after it.
    /// </summary>
    public enum Category
    {
        /// <summary>
        /// None is the default (zero) value, so an unset Category reads as None.
        /// </summary>
        None,
        /// <summary>
        /// Legacy form of None.
        /// </summary>
        NoneLegacy,
        /// <summary>
        /// Basic, the first tier above None.
        /// </summary>
        Basic,
        /// <summary>
        /// Legacy form of Basic.
        /// </summary>
        BasicLegacy,
        /// <summary>
        /// Standard sits between Basic and Premium.
        /// </summary>
        Standard,
        /// <summary>
        /// Legacy form of Standard.
        /// </summary>
        StandardLegacy,
        /// <summary>
        /// Premium sits between Standard and Enterprise.
        /// </summary>
        Premium,
        /// <summary>
        /// Legacy form of Premium.
        /// </summary>
        PremiumLegacy,
        /// <summary>
        /// The highest value; it has no Legacy form.
        /// </summary>
        Enterprise,
    }
}
