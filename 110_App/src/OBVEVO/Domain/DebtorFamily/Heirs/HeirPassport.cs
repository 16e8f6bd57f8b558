/*
 * Holds an heir's passport details as strings that default to empty, and compares two passports
 * across all five fields.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.DebtorFamily.Heirs
{
    public class HeirPassport
    {
        [JsonProperty("serial")]
        public string Serial { get; set; } = string.Empty;

        [JsonProperty("number")]
        public string Number { get; set; } = string.Empty;

        [JsonProperty("givenBy")]
        public string GivenBy { get; set; } = string.Empty;

        [JsonProperty("givenCode")]
        public string GivenCode { get; set; } = string.Empty;

        [JsonProperty("givenDate")]
        public string GivenDate { get; set; } = string.Empty;

        /// <summary>
        /// A null argument throws inside the try and comes back as false; otherwise all five
        /// strings must match exactly, case included.
        /// </summary>
        public bool Equals(HeirPassport heirPassport)
        {
            try
            {
                return Serial == heirPassport.Serial && Number == heirPassport.Number && GivenBy == heirPassport.GivenBy &&
                    GivenCode == heirPassport.GivenCode && GivenDate == heirPassport.GivenDate;
            }
            catch { return false; }
        }
    }
}
