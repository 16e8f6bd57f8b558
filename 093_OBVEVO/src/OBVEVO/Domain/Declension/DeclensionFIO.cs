/*
 * Holds a surname, first name and patronymic, which Newtonsoft.Json writes under the keys
 * lastname, firstname and middlename.
 */
using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.Declension
{
    /// <summary>
    /// DeclensionFIOInfo uses this as the value for each of its six cases.
    /// </summary>
    [Serializable()]
    public class DeclensionFIO
    {
        /// <summary>
        /// Фамилия
        /// </summary>
        [JsonProperty("lastname")]
        public string Lastname { get; set; }

        /// <summary>
        /// Имя
        /// </summary>
        [JsonProperty("firstname")]
        public string Firstname { get; set; }

        /// <summary>
        /// Отчество
        /// </summary>
        [JsonProperty("middlename")]
        public string Middlename { get; set; }
    }
}
