/*
 * Json.NET model of a former spouse's last, first and middle name.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor
{
    /// <summary>
    /// Фамилия имя отчество предыдущего(-их) брачного партнера
    /// </summary>
    public class SpousePreviousFio
    {
        [JsonProperty("lastName")]
        public string LastName { get; set; }

        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        /// <summary>
        /// Returns false for null without throwing. The static string.Equals compares ordinally and
        /// treats two nulls as equal, so absent middle names on both sides match.
        /// </summary>
        public bool Equals(SpousePreviousFio other)
        {
            if (other == null)
            { 
                return false; 
            }
            return 
                string.Equals(this.LastName, other.LastName) &&
                string.Equals(this.FirstName, other.FirstName) &&
                string.Equals(this.MiddleName, other.MiddleName);
        }
    }
}
