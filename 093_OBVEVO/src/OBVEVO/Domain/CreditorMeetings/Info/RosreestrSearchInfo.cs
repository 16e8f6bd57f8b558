/*
 * Pairs the debtor's INN and address, exchanged as JSON under Russian keys; both are plain strings
 * with no check on their form.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Info
{
    public class RosreestrSearchInfo
    {
        /// <summary>
        /// ИНН должника
        /// </summary>
        [JsonProperty(PropertyName = "иннДолжника")]
        public string DebtorINN { set; get; }
        /// <summary>
        /// Адрес должника
        /// </summary>
        [JsonProperty(PropertyName = "адресДолжника")]
        public string DebtorAddress { set; get; }
    }
}
