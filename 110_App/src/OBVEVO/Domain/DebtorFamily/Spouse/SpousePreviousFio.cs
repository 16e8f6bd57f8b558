/*
 * Holds one earlier full name of a spouse and compares two such names part by part.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.DebtorFamily.Spouse
{
    public class SpousePreviousFio
    {
        [JsonProperty("lastName")]
        public string LastName { get; set; }

        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        public bool Equals(SpousePreviousFio other)
        {
            if (other == null)
            {
                return false;
            }

            // The static string.Equals is ordinal and case-sensitive and treats two nulls as
            // equal, while null and "" differ.
            return string.Equals(LastName, other.LastName) && string.Equals(FirstName, other.FirstName) && string.Equals(MiddleName, other.MiddleName);
        }
    }
}
