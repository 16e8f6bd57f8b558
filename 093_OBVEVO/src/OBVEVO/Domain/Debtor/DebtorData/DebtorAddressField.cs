/*
 * Pairs an id with display text for one address level (region, area, city or street) of
 * DebtorAddress.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.DebtorData
{
    public class DebtorAddressField
    {
        /// <summary>
        /// Идентификатор.
        /// </summary>
        [JsonProperty("id")]
        public string Id { get; set; }

        /// <summary>
        /// Текст.
        /// </summary>
        [JsonProperty("text")]
        public string Text { get; set; }
    }
}
