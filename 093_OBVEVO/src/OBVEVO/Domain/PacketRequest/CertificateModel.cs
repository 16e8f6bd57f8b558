/*
 * Holds the serial, number, issuer and dates of a marriage or divorce certificate, mapped to
 * camelCase JSON keys through Newtonsoft attributes.
 */
using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace OBVEVO.Domain.PacketRequest
{
    public class CertificateModel
    {
        /// <summary>
        /// Both dates are nullable, so either one can be left without a value, and both are read
        /// and written through the project's DateConverter instead of the default date handling.
        /// </summary>
        [JsonProperty("marriageDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? MarriageDate { get; set; }

        [JsonProperty("divorceDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? DivorceDate { get; set; }

        [JsonProperty("serial")]
        public string Serial { get; set; }

        [JsonProperty("number")]
        public string Number { get; set; }

        [JsonProperty("givenBy")]
        public string GivenBy { get; set; }
    }
}
