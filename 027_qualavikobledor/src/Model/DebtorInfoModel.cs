using Newtonsoft.Json;

namespace qualavik.obledor.Model
{
    /// <summary>
    /// Данные по процедуре и должнику
    /// </summary>
    public class DebtorInfoModel
    {
        /// <summary>
        /// Идентификатор должника в хранилище
        /// </summary>
        [JsonIgnore]
        public string DebtorId { get; set; }

        /// <summary>
        /// ФИО должника
        /// </summary>
        [JsonProperty("fullname")]
        public string FullName { get; set; }

        /// <summary>
        /// ФИО в сокращенном варианте
        /// </summary>
        [JsonProperty("shortname")]
        public string ShortName { get; set; }

        /// <summary>
        /// ИНН должника
        /// </summary>
        [JsonProperty("inn")]
        public string INN { get; set; }

        /// <summary>
        /// Пол заемщика (false - мужской, true - женский)
        /// </summary>
        [JsonProperty("sex")]
        public bool Sex { get; set; }

        /// <summary>
        /// Дата рождения
        /// </summary>
        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }

        /// <summary>
        /// Место рождения
        /// </summary>
        [JsonProperty("birthPlace")]
        public string BirthPlace { get; set; }

        /// <summary>
        /// Адрес
        /// </summary>
        [JsonProperty("address")]
        public string Address { get; set; }

        /// <summary>
        /// Путь сканированному паспорту
        /// </summary>
        [JsonProperty("passportPath")]
        public string PassportPath { get; set; }

        /// <summary>
        /// Имя файла сканированного паспорта
        /// </summary>
        [JsonProperty("passportFileName")]
        public string PassportFileName { get; set; }

        /// <summary>
        /// Серия паспорта
        /// </summary>
        [JsonProperty("passportSerial")]
        public string PassportSerial { get; set; }

        /// <summary>
        /// Номер паспорта
        /// </summary>
        [JsonProperty("passportNumber")]
        public string PassportNumber { get; set; }

        /// <summary>
        /// Дата выдачи паспорта в формате yyyyMMddHHmmss
        /// </summary>
        [JsonProperty("passportDate")]
        public string PassportDate { get; set; }

        /// <summary>
        /// Кем выдан паспорт
        /// </summary>
        [JsonProperty("passportGiven")]
        public string PassportGiven { get; set; }

        /// <summary>
        /// Код подразделения
        /// </summary>
        [JsonProperty("passportCode")]
        public string PassportCode { get; set; }

        /// <summary>
        /// Идентификатор процедуры банка
        /// </summary>
        [JsonIgnore]
        public string ProcedureId { get; set; }

        /// <summary>
        /// Тип процедуры Реализация или Реструктуризация в виде Enum
        /// </summary>
        [JsonProperty("procedureTypeRaw")]
        public string ProcedureTypeRaw { get; set; }

        /// <summary>
        /// Номер дела о банкротстве
        /// </summary>
        [JsonProperty("procedureActNumber")]
        public string ProcedureActNumber { get; set; }

        /// <summary>
        /// Дата судебного акта в формате yyyyMMddHHmmss
        /// </summary>
        [JsonProperty("procedureDate")]
        public string ProcedureDate { get; set; }

        /// <summary>
        /// Путь судебного акта
        /// </summary>
        [JsonProperty("procedureActPath")]
        public string ProcedureActPath { get; set; }

        /// <summary>
        /// Имя файла судебного акта
        /// </summary>
        [JsonProperty("procedureActFileName")]
        public string ProcedureActFileName { get; set; }

        /// <summary>
        /// Путь заявления о счете РД
        /// </summary>
        [JsonProperty("accountAgreementPath")]
        public string AccountAgreementPath { get; set; }

        /// <summary>
        /// Имя файла заявления о счете РД
        /// </summary>
        [JsonProperty("accountAgreementFileName")]
        public string AccountAgreementFileName { get; set; }
    }
}
