/*
 * Holds the details of a spouse's death and the document that certifies it, serialized with
 * Newtonsoft.Json, and compares two such records field by field.
 */
using OBVEVO.Domain.Converters.JsonConverters;
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Debtor
{
    public class SpouseDeathDataEntryModel
    {
        /// <summary>
        /// Nullable so an unknown death date stays null; DateConverter controls how the date is
        /// read from and written to JSON.
        /// </summary>
        private DateTime? _deathDate ;
        /// <summary>
        /// Defaults to the death certificate title in the nominative case; the genitive form has no
        /// default and stays null until set.
        /// </summary>
        private string _document = "Свидетельство о смерти" ;
        private string _documentGenitive;
        private string _series ;
        private string _number ;
        private string _given ;

        /// <summary>
        /// Дата смерти
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("deathDate")]
        public DateTime? DeathDate { get => _deathDate; set => _deathDate = value; }
        /// <summary>
        /// Тип документа о смерти (В именительном падеже - для заголовков)
        /// </summary>
        [JsonProperty("document")]
        public string Document { get => _document; set => _document = value; }
        /// <summary>
        /// Тип документа о смерти (в родительном падеже - для текста)
        /// </summary>
        [JsonProperty("documentGenitive")]
        public string DocumentGenitive { get => _documentGenitive; set => _documentGenitive = value; }
        /// <summary>
        /// Серия документа
        /// </summary>
        [JsonProperty("series")]
        public string Series { get => _series; set => _series = value; }
        /// <summary>
        /// Номер документа
        /// </summary>
        [JsonProperty("number")]
        public string Number { get => _number; set => _number = value; }
        /// <summary>
        /// Дата выдачи
        /// </summary>
        [JsonProperty("given")]
        public string Given { get => _given; set => _given = value; }

        /// <summary>
        /// Compares all values except DocumentGenitive, so records differing only there are equal;
        /// two null DeathDate values match, one null does not.
        /// </summary>
        public bool Equals(SpouseDeathDataEntryModel data)
        {
            // A null argument fails on member access and is reported as false.
            try
            {
                return DeathDate == data.DeathDate &&
                       Document == data.Document &&
                       Series == data.Series &&
                       Number == data.Number &&
                       Given == data.Given;
            }
            catch 
            {
                return false ;
            }
        }
    }
}
