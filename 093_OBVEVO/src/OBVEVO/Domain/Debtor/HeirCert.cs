/*
 * Holds an heir's inheritance certificate data as three strings mapped to the JSON keys series,
 * num and givenDate.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor
{
    public class HeirCert
    {
        /// <summary>
        /// All three values start as null, since nothing initializes them.
        /// </summary>
        private string _givenDate;

        /// <summary>
        /// Серия
        /// </summary>
        [JsonProperty("series")]
        public string Series { get ; set ; }

        /// <summary>
        /// Номер 
        /// </summary>
        [JsonProperty("num")]
        public string Num { get ; set ; }

        /// <summary>
        /// Дата выдачи
        /// </summary>
        [JsonProperty("givenDate")]
        public string GivenDate { get => _givenDate; set => _givenDate = value; }
    }
}
