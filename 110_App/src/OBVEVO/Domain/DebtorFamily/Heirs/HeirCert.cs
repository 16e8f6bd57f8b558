/*
 * Holds an heir certificate's series, number and issue date as plain strings for JSON.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.DebtorFamily.Heirs
{
    public class HeirCert
    {
        [JsonProperty("series")]
        public string Series { get; set; }

        [JsonProperty("num")]
        public string Num { get; set; }

        [JsonProperty("givenDate")]
        public string GivenDate { get; set; }
    }
}
