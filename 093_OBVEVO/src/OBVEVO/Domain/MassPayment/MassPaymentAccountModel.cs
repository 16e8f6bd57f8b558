using System.Collections.Generic;
using Newtonsoft.Json;

namespace OBVEVO.Domain.MassPayment
{
    /// <summary>
    /// Ответ на запрос о получении списка счетов "для массового погашения"
    /// </summary>
    public class MassPaymentAccountModel
    {
        /// <summary>
        /// Список групп счетов
        /// </summary>
        [JsonProperty("accountGroups")]
        public List<MassPaymentAccountGroupInfo> AccountGroups { get; set; }

        /// <summary>
        /// Список отдельных счетов
        /// </summary>
        [JsonProperty("accounts")]
        public List<MassPaymentAccountInfo> Accounts { get; set; }
    }
}
