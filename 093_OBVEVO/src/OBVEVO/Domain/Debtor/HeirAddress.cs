/*
 * Holds an heir's postal address as separate parts for JSON, and builds one comma-separated string
 * from whichever text parts are filled in. Equality compares all five fields, including the region
 * code, which never appears in the joined string.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace OBVEVO.Domain.Debtor
{
    public class HeirAddress
    {
        /// <summary>
        ///     почтовый индекс адреса наследника
        /// </summary>
        [JsonProperty("postIndex")]
        public string PostIndex { get; set; }

        /// <summary>
        ///     регион адреса наследника
        /// </summary>
        [JsonProperty("region")]
        public string Region { get; set; }

        /// <summary>
        ///     район/город адреса наследника
        /// </summary>
        [JsonProperty("city")]
        public string City { get; set; }

        /// <summary>
        ///     улица/населённый пункт/ и т.д. адреса наследника
        /// </summary>
        [JsonProperty("aaddress")]
        public string AAddress { get; set; }

        /// <summary>
        ///     код региона
        /// </summary>
        [JsonProperty("regionCode")]
        public int? RegionCode { get; set; }

        /// <summary>
        /// Полный адрес (для передачи на сервер)
        /// </summary>
        [JsonProperty("fullAddress")]
        public string FullAddress
        {
            // There is no setter, so the string is rebuilt from the current fields on each read
            // and never stored.
            get
            {
                // Parts are added in a fixed order (index, region, city, street part), and null or
                // empty parts are skipped so no empty separators appear.
                var digits = new List<string>();

                if (!string.IsNullOrEmpty(PostIndex))
                {
                    digits.Add(PostIndex);
                }
                if (!string.IsNullOrEmpty(Region))
                {
                    digits.Add(Region);
                }
                if (!string.IsNullOrEmpty(City))
                {
                    digits.Add(City);
                }
                if (!string.IsNullOrEmpty(AAddress))
                {
                    digits.Add(AAddress);
                }

                // Example: PostIndex "123456", Region empty, City "X", AAddress "Y" gives "123456,
                // X, Y"; if every part is empty, the result is an empty string.
                return string.Join(", ", digits);
            }
        }

        public bool Equals(HeirAddress other)
        {
            // A null argument counts as not equal rather than throwing.
            if (other == null)
            {
                return false;
            }

            // String == is ordinal and case-sensitive, and null differs from an empty string; two
            // null RegionCode values count as equal.
            return PostIndex == other.PostIndex
                && Region == other.Region
                && City == other.City
                && AAddress == other.AAddress
                && RegionCode == other.RegionCode;
        }
    }
}
