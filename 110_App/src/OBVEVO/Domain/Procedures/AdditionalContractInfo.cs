/*
 * Holds the details of one additional contract as Json.NET maps them to and from camelCase keys.
 * Every value, including the dates, amount and payment fields, is kept as a plain string, so this
 * class does no parsing, formatting or checking. Any conversion to dates or numbers happens in the
 * code that reads or fills these properties.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Procedures
{
    public class AdditionalContractInfo
    {
        [JsonProperty("numberInList")]
        public string NumberInList { get; set; }

        [JsonProperty("nameContract")]
        public string NameContract { get; set; }

        [JsonProperty("numberContract")]
        public string NumberContract { get; set; }

        [JsonProperty("dateContract")]
        public string DateContract { get; set; }

        [JsonProperty("dateStart")]
        public string DateStart { get; set; }

        [JsonProperty("dateFinish")]
        public string DateFinish { get; set; }

        [JsonProperty("paymentType")]
        public string PaymentType { get; set; }

        [JsonProperty("amount")]
        public string Amount { get; set; }

        [JsonProperty("regularity")]
        public string Regularity { get; set; }

        [JsonProperty("datePay")]
        public string DatePay { get; set; }

        [JsonProperty("paymentInfo")]
        public string PaymentInfo { get; set; }

        [JsonProperty("holidayPay")]
        public string HolidayPay { get; set; }

        [JsonProperty("notes")]
        public string Notes { get; set; }

        [JsonProperty("category")]
        public string Category { get; set; }
    }
}
