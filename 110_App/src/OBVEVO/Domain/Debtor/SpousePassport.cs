/*
 * Json.NET model of a former spouse's passport data, all stored as strings.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor
{
    /// <summary>
    /// Паспортные данные о предыдущем брачном партнере
    /// </summary>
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

        /// <summary>
        /// Kept as raw text, so Equals compares dates as written, not as parsed values.
        /// </summary>
        [JsonProperty("date")]
        public string Date { get; set; }

        /// <summary>
        /// Ordinal comparison of all five fields. A null argument throws inside the try, and the
        /// catch returns false, so callers get no exception.
        /// </summary>
        public bool Equals(SpousePassport spousePassport)
        {
            try
            {
                return this.Series == spousePassport.Series
                    && this.Number == spousePassport.Number
                    && this.Given == spousePassport.Given
                    && this.Code == spousePassport.Code
                    && this.Date == spousePassport.Date;
            }
            catch
            {
                return false;
            }
        }
    }
}
