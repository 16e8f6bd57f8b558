using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Debtor
{
    /// <summary>
    /// Модель данных о смерти супруга
    /// </summary>
    public class SpouseDeathDataEntryModel
    {
        /// <summary>
        /// Дата смерти
        /// </summary>
        [JsonProperty("deathDate"), JsonConverter(typeof(Converters.JsonConverters.DateConverter))]
        public DateTime? DeathDate { get; set; }
#pragma warning disable IDE1006 // Naming Styles
        /// <summary>
        /// Свидетельство о смерти
        /// </summary>
        [JsonProperty("document")]
        public string Document { get; set; } = "Свидетельство о смерти";
#pragma warning restore IDE1006 // Naming Styles
        /// <summary>
        /// Родительный падеж слова свидетельство
        /// </summary>
        [JsonProperty("documentGenitive")]
        public string DocumentGenitive { get; set; }

        /// <summary>
        /// Серия документа
        /// </summary>
        [JsonProperty("series")]
        public string Series { get; set; }

        /// <summary>
        /// Номер документа
        /// </summary>
        [JsonProperty("number")]
        public string Number { get; set; }

        /// <summary>
        /// Кем выдано документ
        /// </summary>
        [JsonProperty("given")]
        public string Given { get; set; }

        /// <summary>
        /// DocumentGenitive is not compared. Dates match when both are null or equal, including
        /// time. A null argument throws inside the try and yields false.
        /// </summary>
        public bool Equals(SpouseDeathDataEntryModel data)
        {
            try
            {
                return this.DeathDate == data.DeathDate
                    && this.Document == data.Document
                    && this.Series== data.Series
                    && this.Number == data.Number
                    && this.Given == data.Given;
            }
            catch
            {
                return false;
            }
        }
    }
}
