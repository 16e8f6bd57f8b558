/*
 * Holds a mortgagee's name, Inn, agreement, claim id and address for JSON exchange, and turns some
 * of them into a single line of text for reports.
 */
using Newtonsoft.Json;
using System.Text;

namespace OBVEVO.Domain.PersonalProperty
{
    public class Mortgagee
    {
        /// <summary>
        /// Strings start empty and Address starts as a new object, so MortgageeReport can read
        /// Address.FullAddress on a fresh instance; JSON input may still set them to null.
        /// </summary>
        public Mortgagee()
        {
            Name = string.Empty;
            Inn = string.Empty;
            Agreement = string.Empty;
            ClaimId = string.Empty;
            Address = new PropertyItemsSerialization.AddressRu();
        }

        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("inn")]
        public string Inn { get; set; }

        [JsonProperty("agreement")]
        public string Agreement { get; set; }

        [JsonProperty("claimId")]
        public string ClaimId { get; set; }

        [JsonProperty("address")]
        public PropertyItemsSerialization.AddressRu Address { get; set; }

        /// <summary>
        /// Joins whichever of Name, Agreement and Address.FullAddress are non-empty, in that order,
        /// with ", "; Inn and ClaimId are left out. For example, Name "A", empty Agreement and
        /// address "B" give "A, B", and all three empty give "".
        /// </summary>
        public string MortgageeReport()
        {
            var sb = new StringBuilder();
            if (!string.IsNullOrEmpty(Name))
                sb.Append($"{Name}");
            if (!string.IsNullOrEmpty(Agreement))
            {
                // The separator is written only once something is already in the builder, so the
                // text never starts with a comma.
                if (!string.IsNullOrEmpty(sb.ToString()))
                    sb.Append($", ");
                sb.Append($"{Agreement}");
            }
            if (!string.IsNullOrEmpty(Address.FullAddress))
            {
                if (!string.IsNullOrEmpty(sb.ToString()))
                    sb.Append($", ");
                sb.Append($"{Address.FullAddress}");
            }

            return sb.ToString();
        }
    }
}
