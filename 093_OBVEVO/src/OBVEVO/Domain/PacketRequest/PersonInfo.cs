using Newtonsoft.Json;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PassportDocument;

namespace OBVEVO.Domain.PacketRequest
{
    /// <summary>
    /// Информация о физическом лице для отправки
    /// </summary>
    public class PersonInfo
    {
        /// <summary>
        /// Конструктор класса
        /// </summary>
        public PersonInfo()
        {
        }
        
        /// <summary>
        /// ID физического лица (родительского дела лица)
        /// </summary>
        [JsonProperty("personId")]
        public string PersonId { get; set; }

        /// <summary>
        /// Формулировки ФИО лица для 6 падежей
        /// </summary>
        [JsonProperty("fullNames")]
        public Declension<string> FullNames { get; set; } = new Declension<string>();

        /// <summary>
        /// Формулировки ФИО лица для 6 падежей (сокращенное изложение)
        /// </summary>
        [JsonProperty("shortNames")]
        public Declension<string> ShortNames { get; set; } = new Declension<string>();

        /// <summary>
        /// Паспортные данные лица
        /// </summary>
        [JsonProperty("passport")]
        public PassportInfo Passport { get; set; } = new PassportInfo();

        /// <summary>
        /// СНИЛС
        /// </summary>
        [JsonProperty("snils")]
        public string SNILS { get; set; }

        /// <summary>
        /// ИНН
        /// </summary>
        [JsonProperty("inn")]
        public string INN { get; set; }

        /// <summary>
        /// Пол: true - мужской, false - женский
        /// </summary>
        [JsonProperty("sex")]
        public bool Sex { get; set; }
        
    }
}
