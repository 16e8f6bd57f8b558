using Newtonsoft.Json;
using System.Collections.Generic;

namespace qualavik.obledor.Model
{
    /// <summary>
    /// Контейнер со списком процедур
    /// </summary>
    public class SpecialAccoutAppModel
    {
        /// <summary>
        /// Дата формирования заявления
        /// </summary>
        [JsonIgnore]
        public string ApplicationDate { get; set; }

        /// <summary>
        /// Путь к заявлению на спецсчет
        /// </summary>
        [JsonIgnore]
        public string ApplicationPath { get; set; }

        /// <summary>
        /// Файл с заявлением будет отброшен в почту
        /// </summary>
        [JsonIgnore]
        public bool WithSending { get; set; }

        /// <summary>
        /// Процедуры
        /// </summary>
        [JsonProperty("procedures")]
        public IList<ProcedureAppModel> Procedures { get; set; } = new List<ProcedureAppModel>();
    }
}
