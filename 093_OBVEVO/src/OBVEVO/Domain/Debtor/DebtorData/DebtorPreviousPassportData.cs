using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.DebtorData
{
    /// <summary>
    /// Класс хранения предыдущих паспортных данных
    /// </summary>
    public class DebtorPreviousPassportData : DebtorPassportData
    {
        /// <summary>
        /// Дата рождения
        /// </summary>
        [JsonProperty("датаРожд")]
        public string BirthDate { get; set; }
        /// <summary>
        /// Место рождения
        /// </summary>
        [JsonProperty("местоРожд")]
        public string BirthPlace { get; set; }
    }
}
