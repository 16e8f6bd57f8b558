/*
 * Same date-and-note pair as DateInfoModel plus an IsSelected flag, which stays false when the
 * "isSelected" key is absent.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.FA
{
    public class SelectDateInfoModel
    {
        [JsonProperty("isSelected")]
        public bool IsSelected { get; set; }


        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("date")]
        public DateTime? Date { get; set; }

        [JsonProperty("info")]
        public string Info { get; set; } = string.Empty;
    }
}
