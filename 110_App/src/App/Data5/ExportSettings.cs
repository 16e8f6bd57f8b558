using System.Collections.Generic;
using Newtonsoft.Json;

namespace App.Data5
{
    public abstract class ProcedureCodes
    {
        public const string CodeA = "0";

        public const string CodeB = "1";

        public const string CodeC = "2";

    }

    /// <summary>
    /// Полученные параметры экспорта
    /// </summary>
    public class ExportSettings
    {
        /// <summary>
        /// тип выгрузки
        /// </summary>
        [JsonProperty("exportType")]
        public string ExportType { get; set; }

        /// <summary>
        /// признак выгрузки ИНН
        /// </summary>
        [JsonProperty("showINN")]
        public bool ShowInn { get; set; }

        /// <summary>
        /// дата начала периода
        /// </summary>
        [JsonProperty("periodStartDate")]
        public string PeriodStartDate { get; set; }

        /// <summary>
        /// дата окончания периода
        /// </summary>
        [JsonProperty("periodFinishDate")]
        public string PeriodFinishDate { get; set; }

        /// <summary>
        /// выгрузка за все время
        /// </summary>
        [JsonProperty("forAllTime")]
        public bool ForAllTime { get; set; }

        /// <summary>
        /// список дел
        /// </summary>
        [JsonIgnore]
        private List<ProcedureItem> procedureList;
        [JsonProperty("procedureList")]
        public List<ProcedureItem> ProcedureList
        {
            // Created on first read, so callers never see a null list even when JSON omits it.
            get => this.procedureList ?? (this.procedureList = new List<ProcedureItem>());
            set => this.procedureList = value;
        }
    }
}
