/*
 * Holds a debtor's personal properties under camel-case JSON keys, reusing the shared Address and
 * PassportInfo types.
 */
using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.PassportDocument;

namespace OBVEVO.Domain.Debtor.DebtorProps
{
    public class DebtorPropsInfo
    {
        [JsonProperty("lastName")]
        public string LastName { get; set; }

        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        [JsonProperty("sex")]
        public bool Sex { get; set; }

        /// <summary>
        /// BirthDate is nullable and is read and written through DateConverter, so that converter
        /// decides this date's JSON format.
        /// </summary>
        [JsonProperty("dateBirth"), JsonConverter(typeof(DateConverter))]
        public DateTime? BirthDate { get; set; }

        [JsonProperty("placeBirth")]
        public string BirthPlace { get; set; }

        [JsonProperty("inn")]
        public string INN { get; set; }

        [JsonProperty("snils")]
        public string SNILS { get; set; }

        /// <summary>
        /// OGRN is bound to the "ogrnip" key, so JSON that uses an "ogrn" key leaves it null.
        /// </summary>
        [JsonProperty("ogrnip")]
        public string OGRN { get; set; }

        [JsonProperty("address")]
        public Address.Address Address { get; set; }

        [JsonProperty("passport")]
        public PassportInfo Passport { get; set; }
    }
}
