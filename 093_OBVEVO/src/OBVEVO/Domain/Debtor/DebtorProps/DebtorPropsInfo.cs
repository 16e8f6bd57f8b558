using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.PassportDocument;

namespace OBVEVO.Domain.Debtor.DebtorProps
{
    /// <summary>
    /// Reference fields have no defaults, so they stay null when the JSON omits them, unlike
    /// PaymentReceiver, which starts with empty strings and new objects.
    /// </summary>
    public class DebtorPropsInfo
    {
        /// <summary>
        /// Фамилия.
        /// </summary>
        [JsonProperty("lastName")]
        public string LastName { get; set; }

        /// <summary>
        /// Имя.
        /// </summary>
        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        /// <summary>
        /// Отчество.
        /// </summary>
        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        /// <summary>
        /// Пол.
        /// </summary>
        [JsonProperty("sex")]
        public bool Sex { get; set; }

        /// <summary>
        /// Дата рождения.
        /// </summary>
        [JsonConverter(typeof(Converters.JsonConverters.DateConverter))]
        [JsonProperty("dateBirth")]
        public DateTime? BirthDate { get; set; }

        /// <summary>
        /// Место рождения.
        /// </summary>
        [JsonProperty("placeBirth")]
        public string BirthPlace { get; set; }

        /// <summary>
        /// ИНН.
        /// </summary>
        [JsonProperty("inn")]
        public string INN { get; set; }

        /// <summary>
        /// СНИЛС.
        /// </summary>
        [JsonProperty("snils")]
        public string SNILS { get; set; }

        /// <summary>
        /// ОГРНИП.
        /// </summary>
        [JsonProperty("ogrnip")]
        public string OGRN { get; set; }

        /// <summary>
        /// Объект, содержащий данные об адресе.
        /// </summary>
        [JsonProperty("address")]
        public Address.Address Address { get; set; }

        /// <summary>
        /// Объект, содержащий данные о паспорте.
        /// </summary>
        [JsonProperty("passport")]
        public PassportInfo Passport { get; set; }
    }
}
