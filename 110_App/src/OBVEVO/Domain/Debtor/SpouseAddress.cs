/*
 * Json.NET model of a spouse's address with the same shape and logic as the heir address: four
 * text parts and a region code, a computed fullAddress, and a field-by-field Equals overload.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.Debtor
{
    /// <summary>
    /// Адрес спруга(и)
    /// </summary>
    public class SpouseAddress
    {
        /// <summary>
        /// Индекс
        /// </summary>
        [JsonProperty("postIndex")]
        public string PostIndex { get; set; }

        /// <summary>
        /// Регион
        /// </summary>
        [JsonProperty("region")]
        public string Region { get; set; }

        /// <summary>
        /// Город
        /// </summary>
        [JsonProperty("city")]
        public string City { get; set; }

        /// <summary>
        /// Дополнительный адрес
        /// </summary>
        [JsonProperty("aaddress")]
        public string AAddress { get; set; }

        ///<summary>
        /// Код региона
        /// </summary>
        [JsonProperty("regionCode")]
        public int? RegionCode { get; set; }

        /// <summary>
        /// Read-only and rebuilt on each read, so it always reflects the current fields; RegionCode
        /// never appears in it.
        /// </summary>
        [JsonProperty("fullAddress")]
        public string FullAddress => GetFullAddress();

        /// <summary>
        /// Возвращает полный адрес человека.
        /// Формат: { Индекс }, { Регион }, { Город }, { Доп. адрес }
        /// </summary>
        /// <returns></returns>
        private string GetFullAddress()
        {
            // Only non-empty parts are kept, in a fixed order, and joined with ", ": PostIndex
            // null, Region "Tatarstan", City "Kazan", AAddress "Lenina 1" gives "Tatarstan, Kazan,
            // Lenina 1".
            List<string> fullAddress = new List<string>();

            if (!string.IsNullOrEmpty(PostIndex))
            {
                fullAddress.Add(PostIndex);
            }

            if (!string.IsNullOrEmpty(Region))
            {
                fullAddress.Add(Region);
            }

            if (!string.IsNullOrEmpty(City))
            {
                fullAddress.Add(City);
            }

            if (!string.IsNullOrEmpty(AAddress))
            {
                fullAddress.Add(AAddress);
            }

            return String.Join(", ", fullAddress);
        }
        public bool Equals(SpouseAddress other)
        {
            // The explicit null check makes a null argument return false without throwing.
            if (other == null)
            {
                return false;
            }
            // RegionCode is compared as a nullable int, so two nulls match but null and 0 do not.
            return 
                this.PostIndex == other.PostIndex &&
                this.Region == other.Region &&
                this.City == other.City &&
                this.AAddress == other.AAddress &&
                this.RegionCode == other.RegionCode;
        }
    }
}
