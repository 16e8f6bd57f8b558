using Newtonsoft.Json;
namespace GARTARO.Data.CS.FedresursMessages.Model
{
    /// <summary>
    /// Объект "Должник"
    /// </summary>
    public class Debtor
    {
        /// <summary>
        /// Every string field starts as an empty string rather than null, so code reading a freshly
        /// built debtor can use the values without null checks. When Json.NET fills the object,
        /// this constructor runs first, so properties missing from the JSON stay empty. A property
        /// sent explicitly as null replaces the empty string with null, so deserialized debtors can
        /// still hold nulls.
        /// </summary>
        public Debtor()
        {
            Title = string.Empty;
            TitleRodPadezh = string.Empty;
            Ogrn = string.Empty;
            Inn = string.Empty;
            Snils = string.Empty;
            // The flag starts as true although Address starts empty, so a debtor built without
            // setting either reads as having a factual address.
            IsAddressFact = true;
            Address = string.Empty;
            BirthDate = string.Empty;
            BirthPlace = string.Empty;
            PreviousNames = string.Empty;
            ProcBeginText = string.Empty;
            DeathDate = string.Empty;
        }
        /// <summary>
        /// Наименование (в именительном падеже) (обязательно к заполнению)
        /// </summary>
        [JsonProperty("title")]
        public string Title { get; set; }
        /// <summary>
        /// Наименование должника (в родительном падеже)
        /// </summary>
        [JsonProperty("titleRodPadezh")]
        public string TitleRodPadezh { get; set; }
        /// <summary>
        /// ОГРН
        /// </summary>
        [JsonProperty("ogrn")]
        public string Ogrn { get; set; }
        /// <summary>
        /// ИНН
        /// </summary>
        [JsonProperty("inn")]
        public string Inn { get; set; }
        /// <summary>
        /// СНИЛС
        /// </summary>
        [JsonProperty("snils")]
        public string Snils { get; set; }
        /// <summary>
        /// Признак "Адрес является фактической юр.адрессом (true - фактический адрес в адрес поля, false - фактический адрес не указан)"
        /// </summary>
        [JsonProperty("isAddressFact")]
        public bool IsAddressFact { get; set; }
        /// <summary>
        /// Адрес должника
        /// </summary>
        [JsonProperty("address")]
        public string Address { get; set; }
        /// <summary>
        /// Дата рождения должника из текста сообщения. Поле только для сообщения с типом "Введение реализации имущества"
        /// </summary>
        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }
        /// <summary>
        /// Место рождения должника из текста сообщения. Поле только для сообщения с типом "Введение реализации имущества"
        /// </summary>
        [JsonProperty("birthPlace")]
        public string BirthPlace { get; set; }
        /// <summary>
        /// Прежние имена (фамилии) (если есть) должника из текста сообщения. Поле только для сообщения с типом "Введение реализации имущества"
        /// </summary>
        [JsonProperty("previousNames")]
        public string PreviousNames { get; set; }
        /// <summary>
        /// Сведения о введении процедуры банкротства  из текста сообщения. Поле только для сообщения с типом "Введение реализации имущества"
        /// </summary>
        [JsonProperty("procBeginText")]
        public string ProcBeginText { get; set; }
        /// <summary>
        /// Дата смерти из текста сообщения. Поле только для сообщения с типом "Введение реализации имущества"
        /// </summary>
        [JsonProperty("deathDate")]
        public string DeathDate { get; set; }
    }
}
