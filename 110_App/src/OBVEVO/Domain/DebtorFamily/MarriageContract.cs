using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.DebtorFamily
{
    /// <summary>
    /// A marriage contract document of a relative. The date is read and written through
    /// DateConverter.
    /// </summary>
    public class MarriageContract
    {
        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("number")]
        public string Number { get; set; }

        [JsonProperty("date"), JsonConverter(typeof(DateConverter))]
        public DateTime? Date { get; set; }

        [JsonProperty("docFilePath")]
        public string DocFilePath { get; set; }

        /// <summary>
        /// Field-by-field copy. All fields are strings or a nullable date, so nothing is shared
        /// with the source.
        /// </summary>
        public MarriageContract Clone()
        {
            return new MarriageContract()
            {
                Name = Name,
                Number = Number,
                Date = Date,
                DocFilePath = DocFilePath
            };
        }
    }
}
