using Newtonsoft.Json;

namespace qualavik.obledor.Model
{
    /// <summary>
    /// Данные менеджера в профиле
    /// </summary>
    public class ManagerInfoModel
    {
        /// <summary>
        /// Идентификатор менеджера в хранилище
        /// </summary>
        [JsonIgnore]
        public string Id { get; set; }

        /// <summary>
        /// Данных нет
        /// </summary>
        [JsonProperty("isNoData")]
        public bool IsNoData { get; set; }

        /// <summary>
        /// ФИО менеджера
        /// </summary>
        [JsonProperty("fullname")]
        public string FullName { get; set; }

        /// <summary>
        /// ФИО в сокращенном варианте
        /// </summary>
        [JsonProperty("shortname")]
        public string ShortName { get; set; }

        /// <summary>
        /// ИНН
        /// </summary>
        [JsonProperty("inn")]
        public string INN { get; set; }

        /// <summary>
        /// Регион
        /// </summary>
        [JsonProperty("region")]
        public string Region { get; set; }

        /// <summary>
        /// Использовать электронную почту процедуры
        /// </summary>
        [JsonProperty("useProcedureEmail")]
        public bool UseProcedureEmail { get; set; }

        /// <summary>
        /// Электронная почта процедуры
        /// </summary>
        [JsonProperty("procedureEmail")]
        public string ProcedureEmail { get; set; }

        /// <summary>
        /// Электронная почта менеджера
        /// </summary>
        [JsonProperty("managerEmail")]
        public string ManagerEmail { get; set; }

        /// <summary>
        /// Телефон менеджера
        /// </summary>
        [JsonProperty("managerPhone")]
        public string ManagerPhone { get; set; }

        /// <summary>
        /// Имя файла паспорта менеджера
        /// </summary>
        [JsonProperty("passportFileName")]
        public string PassportFileName { get; set; }

        /// <summary>
        /// Путь к файлу паспорта менеджера
        /// </summary>
        [JsonProperty("passportPath")]
        public string PassportPath { get; set; }

        /// <summary>
        /// Имя файла заявления менеджера от электронного ключа
        /// </summary>
        [JsonProperty("appDocFileName")]
        public string AppDocFileName { get; set; }

        /// <summary>
        /// Путь к файлу заявления менеджера от электронного ключа
        /// </summary>
        [JsonProperty("appDocPath")]
        public string AppDocPath { get; set; }

        /// <summary>
        /// Вариант подписи менеджера - выбрать "ЭЦП" или "Фио"
        /// </summary>
        [JsonProperty("managerSign")]
        public string ManagerSign { get; set; }

        /// <summary>
        /// Информация электронного ключа для вывода в интерфейсе
        /// </summary>
        [JsonProperty("elkData")]
        public ElkInfoModel ElkData { get; set; } = new ElkInfoModel();
    }
}
