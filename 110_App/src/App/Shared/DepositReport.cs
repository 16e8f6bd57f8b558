using System;

namespace App.Shared
{
    /// <summary>
    /// Результат проверки: данные не найдены или найдены
    /// </summary>
    public class DepositReport
    {
        /// <summary>
        /// ФИО
        /// </summary>
        public string DebtorName { get; set; }

        /// <summary>
        /// Номер дела
        /// </summary>
        public string CaseNumber { get; set; }

        /// <summary>
        /// ИНН должника;
        /// </summary>
        public string TaxId { get; set; }

        /// <summary>
        /// Сумма, перечисленная в суд для выплаты вознаграждения
        /// </summary>
        public Nullable<double> DepositAmount { get; set; }

        /// <summary>
        /// Получатель на который зачислена выплата вознаграждения
        /// </summary>
        public string CourtPayment { get; set; }

        /// <summary>
        /// Сумма перечисленная на л/с
        /// </summary>
        public Nullable<double> DepositSum { get; set; }

        /// <summary>
        /// Наименование процедуры
        /// </summary>
        public string ProcedureName { get; set; }

        /// <summary>
        /// Дата введения процедуры
        /// </summary>
        public Nullable<DateTime> TransferDate { get; set; }

        /// <summary>
        /// ФИО АУ
        /// </summary>
        public string Trustee { get; set; }

        /// <summary>
        /// ИНН АУ
        /// </summary>
        public string Remarks { get; set; }

        /// <summary>
        /// СРО АУ
        /// </summary>
        public string Status { get; set; }

        /// <summary>
        /// Комментарий
        /// </summary>
        public string Comment { get; set; }
    }

    /// <summary>
    /// Информация о распределении результата проверки в файл
    /// </summary>
    internal class ReportHeader
    {
        /// <summary>
        /// CaseId is kept as free text. No format or uniqueness is enforced here, and it is null
        /// until assigned.
        /// </summary>
        public string CaseId { get; set; }

        /// <summary>
        /// CourtName is a plain string with no length or content rule. An empty string and null are
        /// different values, and nothing here makes them the same.
        /// </summary>
        public string CourtName { get; set; }

        /// <summary>
        /// JudgeName is stored exactly as given, with no trimming or normalisation.
        /// </summary>
        public string JudgeName { get; set; }

        /// <summary>
        /// ClaimNumber is a string rather than a number, so leading zeros and separators survive
        /// unchanged.
        /// </summary>
        public string ClaimNumber { get; set; }

        /// <summary>
        /// ReportPeriod is a single text value, not a pair of dates. Any parsing into a start and
        /// end belongs to whoever reads it.
        /// </summary>
        public string ReportPeriod { get; set; }

        /// <summary>
        /// ReportDate is nullable, so an unknown date stays null instead of falling back to
        /// DateTime.MinValue. Readers must handle the null case before formatting or comparing it.
        /// </summary>
        public Nullable<DateTime> ReportDate { get; set; }
    }

    /// <summary>
    /// Запрос на получение списка дел в ЕФРСБ
    /// </summary>
    public class ProcedureFilter
    {
        /// <summary>
        /// Сдвиг
        /// </summary>
        [Newtonsoft.Json.JsonProperty("offset")]
        public int Offset { get; set; }

        /// <summary>
        /// Кол-во
        /// </summary>
        [Newtonsoft.Json.JsonProperty("count")]
        public int Count { get; set; }

        /// <summary>
        /// Фильтр на наименование
        /// </summary>
        [Newtonsoft.Json.JsonProperty("procedureNameFilter")]
        public string ProcedureNameFilter { get; set; }

        /// <summary>
        /// Учитывать ли получил ли АУ деньги за процедуру
        /// </summary>
        [Newtonsoft.Json.JsonProperty("showIsReceivedAlsoFilter")]
        public bool ShowIsReceivedAlsoFilter { get; set; }
    }

    /// <summary>
    /// Список дел
    /// </summary>
    public class ProcedureListResponse
    {
        /// <summary>
        /// Список объектов процедур
        /// </summary>
        [Newtonsoft.Json.JsonProperty("procedureList")]
        public System.Collections.Generic.List<ProcedureItem> ProcedureList { get; set; }
        /// <summary>
        /// Сдвиг
        /// </summary>
        [Newtonsoft.Json.JsonProperty("offset")]
        public int Offset { get; set; }

        /// <summary>
        /// Кол-во записей итоговой выборки
        /// </summary>
        [Newtonsoft.Json.JsonProperty("totalCount")]
        public int TotalCount { get; set; }
    }

    /// <summary>
    /// Обертка результата
    /// </summary>
    internal class PagedList<T>
    {
        /// <summary>
        /// Выборка объектов
        /// </summary>
        public System.Collections.Generic.List<T> Items { get; set; }

        /// <summary>
        /// Сдвиг
        /// </summary>
        public int Offset { get; set; }

        /// <summary>
        /// Кол-во записей итоговой выборки
        /// </summary>
        public int Limit { get; set; }

        /// <summary>
        /// Конструктор
        /// </summary>
        public PagedList()
        {
            // Items starts as an empty list so a freshly built PagedList can be enumerated or
            // added to without a null check. The setter is public, though, so a caller can still
            // replace it with null or with a list shared elsewhere.
            Items = new System.Collections.Generic.List<T>();
        }
    }

    /// <summary>
    /// Объект
    /// </summary>
    public class ProcedureItem
    {
        /// <summary>
        /// Идентификатор в ЕФРСБ
        /// </summary>
        [Newtonsoft.Json.JsonProperty("manProcId")]
        public System.Guid ManProcId { get; set; }

        /// <summary>
        /// Наименование процедуры
        /// </summary>
        [Newtonsoft.Json.JsonProperty("procedureName")]
        public string ProcedureName { get; set; }

        /// <summary>
        /// Дата закрытия процедуры
        /// </summary>
        [Newtonsoft.Json.JsonConverter(typeof(OBVEVO.Domain.Converters.JsonConverters.DateConverter))]
        [Newtonsoft.Json.JsonProperty("dateCloseProcedure")]
        public DateTime DateCloseProcedure { get; set; }

        /// <summary>
        /// Сумма вознаграждения, которое было внесено на депозит
        /// </summary>
        [Newtonsoft.Json.JsonProperty("sumOnDeposit")]
        public double SumOnDeposit { get; set; }

        /// <summary>
        /// Получил ли АУ деньги за процедуру
        /// </summary>
        [Newtonsoft.Json.JsonProperty("isReceived")]
        public bool IsReceived { get; set; }

        /// <summary>
        /// Статус дела: "Завершено/Не завершено"
        /// </summary>
        [Newtonsoft.Json.JsonProperty("isClosed")]
        public bool IsClosed { get; set; }
    }

    /// <summary>
    /// Список
    /// </summary>
    [Obsolete("TODO: удалить этот контейнер")]
    public class ProcedureContainer
    {
        /// <summary>
        /// Список объектов процедур
        /// </summary>
        public System.Collections.Generic.List<ProcedureItem> Procedures { get; set; }
    }
}
