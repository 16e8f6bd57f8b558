/*
 * Json.NET data model for a debtor's heir. DebtorHeir holds personal data and nests an address, a
 * passport and a certificate, each created at construction, so a fresh instance never has null
 * sub-objects unless JSON or a caller assigns null. HeirAddress also emits a computed fullAddress
 * string built from its four text parts. HeirAddress and HeirPassport carry Equals overloads that
 * compare field by field; these do not override object.Equals, so collections and == still use
 * reference identity.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.Debtor
{
    /// <summary>
    /// Адрес наследника должника
    /// </summary>
    public class HeirAddress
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
        /// Get-only and recomputed on every read; with no setter, a fullAddress value arriving in
        /// JSON is not stored. RegionCode is not part of it.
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
            // Parts are appended in a fixed order and null or empty ones are skipped, so no
            // doubled separators appear: PostIndex "123456", Region null, City "Kazan", AAddress
            // "" gives "123456, Kazan"; all four empty gives an empty string.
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
        public bool Equals(HeirAddress other)
        {
            if (other == null)
            {
                return false;
            }
            // Ordinal string comparison of all five fields, including RegionCode, where two nulls
            // count as equal.
            return 
                this.PostIndex == other.PostIndex &&
                this.Region == other.Region &&
                this.City == other.City &&
                this.AAddress == other.AAddress &&
                this.RegionCode == other.RegionCode;
        }
    }


    /// <summary>
    /// Every field defaults to an empty string, so an absent JSON property reads as "" rather than
    /// null.
    /// </summary>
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
        /// There is no null check: a null argument throws on the first member access, and the catch
        /// turns that into false.
        /// </summary>
        public bool Equals(HeirPassport heirPassport)
        {
            try
            {
                return this.Serial == heirPassport.Serial
                    && this.Number == heirPassport.Number
                    && this.GivenBy == heirPassport.GivenBy
                    && this.GivenCode == heirPassport.GivenCode
                    && this.GivenDate == heirPassport.GivenDate;
            }
            catch
            {
                return false;
            }
        }
    }


    /// <summary>
    /// Unlike the passport, these fields start as null and there is no Equals overload.
    /// </summary>
    public class HeirCert
    {
        [JsonProperty("series")]
        public string Series { get; set; }

        [JsonProperty("num")]
        public string Num { get; set; }

        [JsonProperty("givenDate")]
        public string GivenDate { get; set; }
    }

    public class DebtorHeir
    {
        [JsonProperty("id")]
        public string Id { get; set; }

        [JsonProperty("lastName")]
        public string LastName { get; set; }

        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }

        [JsonProperty("birthPlace")]
        public string BirthPlace { get; set; }

        [JsonProperty("inn")]
        public string Inn { get; set; }

        [JsonProperty("snils")]
        public string Snils { get; set; }

        /// <summary>
        /// Defaults to true when the JSON has no isMale property.
        /// </summary>
        [JsonProperty("isMale")]
        public bool IsMale { get; set; } = true;

        [JsonProperty("address")]
        public HeirAddress Address { get; set; } = new HeirAddress();

        [JsonProperty("passport")]
        public HeirPassport Passport { get; set; } = new HeirPassport();

        [JsonProperty("certificate")]
        public HeirCert Certificate { get; set; } = new HeirCert();
    }
}
