/*
 * Holds a spouse's passport parts as strings that are null by default, and Equals requires all
 * five to match.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.DebtorFamily.Spouse
{
    public class SpousePassport
    {
        [JsonProperty("series")]
        public string Series { get; set; }

        [JsonProperty("number")]
        public string Number { get; set; }

        [JsonProperty("given")]
        public string Given { get; set; }

        [JsonProperty("code")]
        public string Code { get; set; }

        [JsonProperty("date")]
        public string Date { get; set; }

        /// <summary>
        /// A null argument throws inside the try and comes back as false. Null fields compare
        /// equal, so two passports that were never filled match.
        /// </summary>
        public bool Equals(SpousePassport spousePassport)
        {
            try
            {
                return Series == spousePassport.Series && Number == spousePassport.Number && Given == spousePassport.Given &&
                    Code == spousePassport.Code && Date == spousePassport.Date;
            }
            catch { return false; }
        }
    }
}
