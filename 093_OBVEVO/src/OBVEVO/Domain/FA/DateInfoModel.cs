/*
 * Newtonsoft.Json data carrier pairing an optional date, read and written through DateConverter,
 * with a free-text note under "info".
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.FA
{
    public class DateInfoModel
    {
        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("date")]
        public DateTime? Date { get; set; }

        [JsonProperty("info")]
        public string Info { get; set; } = string.Empty;
    }
}
