using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Declension;

namespace OBVEVO.Domain.PacketRequest
{
    /// <summary>
    /// Информация о СРО
    /// </summary>
    public class SroInfo
    {
        /// <summary>
        /// Формулировки наименований СРО для 6 падежей
        /// </summary>
        [JsonProperty("fullNames")]
        public Declension<string> FullNames { get; set; } = new Declension<string>();

        /// <summary>
        /// Формулировки сокращенных наименований СРО для 6 падежей
        /// </summary>
        [JsonProperty("shortNames")]
        public Declension<string> ShortNames { get; set; } = new Declension<string>();

        /// <summary>
        /// Адрес СРО
        /// </summary>
        [JsonProperty("address")]
        public AddressModel Address { get; set; } = new AddressModel();

        /// <summary>
        /// Регистрационный номер
        /// </summary>
        [JsonProperty("number")]
        public string Number { get; set; }

        /// <summary>
        /// ИНН
        /// </summary>
        [JsonProperty("inn")]
        public string INN { get; set; }

        /// <summary>
        /// ОГРН
        /// </summary>
        [JsonProperty("ogrn")]
        public string OGRN { get; set; }
    }
}
