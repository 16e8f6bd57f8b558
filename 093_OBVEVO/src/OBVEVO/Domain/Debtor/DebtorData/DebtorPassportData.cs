using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.DebtorData
{
    /// <summary>
    /// Класс хранения паспортных данных
    /// </summary>
    public class DebtorPassportData
    {
        /// <summary>
        /// Паспорт
        /// </summary>
        [JsonProperty("паспорт")]
        public DebtorPassport Passport { get; set; }
    }
}
