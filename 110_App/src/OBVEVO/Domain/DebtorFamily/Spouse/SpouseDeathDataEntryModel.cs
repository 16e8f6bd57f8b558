/*
 * Records a spouse's death: a date read and written through DateConverter, a document name that
 * defaults to a fixed certificate title, the series, number and issuer, and a file path. Equals
 * compares the fields that identify the record.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.DebtorFamily.Spouse
{
    public class SpouseDeathDataEntryModel
    {
        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("deathDate")]
        public DateTime? DeathDate { get; set; }

        [JsonProperty("documentGenitive")]
        public string DocumentGenitive { get; set; }

        [JsonProperty("document")]
        /// <summary>
        /// Наименование документа по Ед. Классификатору
        /// </summary>
        public string Document { get; set; } = "Свидетельство о смерти";

        [JsonProperty("series")]
        public string Series { get; set; }

        [JsonProperty("number")]
        public string Number { get; set; }

        [JsonProperty("given")]
        public string Given { get; set; }

        [JsonProperty("docFilePath")]
        public string DocFilePath { get; set; }

        /// <summary>
        /// DocumentGenitive and DocFilePath are ignored here. A null argument throws inside the try
        /// and comes back as false, and two null DeathDate values count as equal.
        /// </summary>
        public bool Equals(SpouseDeathDataEntryModel data)
        {
            try
            {
                return DeathDate == data.DeathDate && Document == data.Document &&
                    Series == data.Series && Number == data.Number && Given == data.Given;
            }
            catch { return false; }
        }
    }
}
