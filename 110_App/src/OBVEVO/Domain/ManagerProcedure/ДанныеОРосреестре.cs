using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.ManagerProcedure
{
    /// <summary>
    /// Данные о записи в Росреестре
    /// </summary>
    [Serializable]
    public class ДанныеОРосреестре
    {
        /// <summary>
        /// Полное наименование
        /// </summary>
        [JsonProperty("fullName")]
        public string FullName { get; set; }

        /// <summary>
        /// Краткое наименование
        /// </summary>
        [JsonProperty("shortName")]
        public string ShortName { get; set; }

        /// <summary>
        /// Адрес
        /// </summary>
        [JsonProperty("address")]
        public string Address { get; set; }
    }
}
