/*
 * Wraps a single DebtorPassport under the Cyrillic key for passport.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.DebtorData
{
    public class DebtorPassportData
    {
        [JsonProperty("паспорт")]
        public DebtorPassport Passport { get; set; }
    }
}
