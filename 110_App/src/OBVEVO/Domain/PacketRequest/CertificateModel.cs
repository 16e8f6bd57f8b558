using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.PacketRequest
{
    /// <summary>
    /// Модель свидетельства
    /// </summary>
    public class CertificateModel
    {
        /// <summary>
        /// Дата заключения (регистрации) брака
        /// </summary>
        [JsonProperty("marriageDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? MarriageDate { get; set; }

        /// <summary>
        /// Дата расторжения брака
        /// </summary>
        [JsonProperty("divorceDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? DivorceDate { get; set; }

        /// <summary>
        /// "Серия"
        /// </summary>
        [JsonProperty("serial")]
        public string Serial { get; set; }

        /// <summary>
        /// "Номер"
        /// </summary>
        [JsonProperty("number")]
        public string Number { get; set; }

        /// <summary>
        /// "Кем выдан"
        /// </summary>
        [JsonProperty("givenBy")]
        public string GivenBy { get; set; }
    }
}
