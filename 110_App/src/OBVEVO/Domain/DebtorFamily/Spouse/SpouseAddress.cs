/*
 * Stores a spouse's address as separate parts, builds a comma-joined full address from them and
 * compares two addresses part by part. FullAddress is computed on every read and written to JSON,
 * but it has no setter, so a fullAddress key in incoming JSON is ignored. RegionCode takes part in
 * Equals but not in the joined text.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace OBVEVO.Domain.DebtorFamily.Spouse
{
    public class SpouseAddress
    {
        [JsonProperty("postIndex")]
        public string PostIndex { get; set; }

        [JsonProperty("region")]
        public string Region { get; set; }

        [JsonProperty("city")]
        public string City { get; set; }

        [JsonProperty("aaddress")]
        public string AAddress { get; set; }

        [JsonProperty("regionCode")]
        public int? RegionCode { get; set; }

        [JsonProperty("fullAddress")]
        public string FullAddress
        {
            get
            {
                // Null or empty parts are skipped. For example, an empty PostIndex, Region "R",
                // City "C" and AAddress "D 1" give "R, C, D 1", and all parts empty give "".
                List<string> data = new List<string>();

                if (!string.IsNullOrEmpty(PostIndex))
                {
                    data.Add(PostIndex);
                }

                if (!string.IsNullOrEmpty(Region))
                {
                    data.Add(Region);
                }

                if (!string.IsNullOrEmpty(City))
                {
                    data.Add(City);
                }

                if (!string.IsNullOrEmpty(AAddress))
                {
                    data.Add(AAddress);
                }

                return string.Join(", ", data);
            }
        }

        public bool Equals(SpouseAddress other)
        {
            if (other == null)
            {
                return false;
            }

            return PostIndex == other.PostIndex && Region == other.Region
                && City == other.City && AAddress == other.AAddress && RegionCode == other.RegionCode;
        }
    }
}
