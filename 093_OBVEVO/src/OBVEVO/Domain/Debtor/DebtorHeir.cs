/*
 * Holds one heir's personal data as a JSON-mapped model: name parts, sex, birth details, tax and
 * insurance numbers, plus nested address, passport and inheritance certificate objects. Each
 * property reads and writes its private field directly, with no validation, and the JsonProperty
 * names fix the camelCase keys used when Newtonsoft.Json serializes or fills it.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor
{
    public class DebtorHeir
    {
        private string _id;
        private string _lastName;
        private string _firstName;
        private string _middleName;
        /// <summary>
        /// Defaults to true, so an heir read from JSON without an isMale key is treated as male.
        /// </summary>
        private bool _isMale = true;
        /// <summary>
        /// Dates are kept as raw strings, so no format is checked or parsed here; whatever text the
        /// source sends is stored and written back unchanged.
        /// </summary>
        private string _birthDate;
        private string _birthPlace;
        /// <summary>
        /// The nested objects start as empty instances so callers can read Address, Passport or
        /// Certificate fields on a new heir without a null check; the setters can still replace
        /// them, including with null.
        /// </summary>
        private HeirAddress _registrationAddress = new HeirAddress();
        private HeirPassport _passport = new HeirPassport();
        private HeirCert _certificate = new HeirCert() ;
        private string _inn;
        private string _snils;

    /// <summary>
    /// Уникальный код наследника
    /// </summary>
    [JsonProperty("id")]
        public string Id { get => _id; set => _id = value; }

        /// <summary>
        /// Фамилия
        /// </summary>
        [JsonProperty("lastName")]
        public string LastName { get => _lastName; set => _lastName = value; }

        /// <summary>
        /// Имя
        /// </summary>
        [JsonProperty("firstName")]
        public string FirstName { get => _firstName; set => _firstName = value; }

        /// <summary>
        /// Отчество
        /// </summary>
        [JsonProperty("middleName")]
        public string MiddleName { get => _middleName; set => _middleName = value; }

        /// <summary>
        /// Признак Мужского пола
        /// </summary>
        [JsonProperty("isMale")]
        public bool IsMale { get => _isMale; set => _isMale = value; }

        /// <summary>
        /// Дата рождения
        /// </summary>
        [JsonProperty("birthDate")]
        public string BirthDate { get => _birthDate; set => _birthDate = value; }

        /// <summary>
        /// Место рождения
        /// </summary>
        [JsonProperty("birthPlace")]
        public string BirthPlace { get => _birthPlace; set => _birthPlace = value; }

        /// <summary>
        /// Адрес места жительства
        /// </summary>
        [JsonProperty("address")]
        public HeirAddress Address { get => _registrationAddress; set => _registrationAddress = value; }
        /// <summary>
        /// Паспортные данные
        /// </summary>
        [JsonProperty("passport")]
        public HeirPassport Passport { get => _passport; set => _passport = value; }

        /// <summary>
        /// Данные свидетельства о праве на наследство
        /// </summary>
        [JsonProperty("certificate")]
        public HeirCert Certificate { get => _certificate; set => _certificate = value; }

        /// <summary>
        /// ИНН
        /// </summary>
        [JsonProperty("inn")]
        public string Inn { get => _inn; set => _inn = value; }

        /// <summary>
        /// СНИЛС
        /// </summary>
        [JsonProperty("snils")]
        public string Snils { get => _snils; set => _snils = value; }
    }
}
