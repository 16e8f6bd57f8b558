/*
 * Holds the export settings exchanged as JSON with the export dialog's page and later read by
 * MailExcelTable.
 */
using Newtonsoft.Json;
using System.Collections.Generic;
using Excel = Microsoft.Office.Interop.Excel;

namespace GARTARO.Data.CS.Documents.ExportExcel
{
    public class ExportExcelModel
    {
        [JsonProperty("exportType")]
        public string ExportType { get; set; }

        [JsonProperty("showINN")]
        public bool ShowINN { get; set; }

        /// <summary>
        /// Kept as text; the dialog fills it as dd.MM.yyyy and MailExcelTable parses it with
        /// DateTime.TryParse.
        /// </summary>
        [JsonProperty("periodStartDate")]
        public string PeriodStartDate { get; set; }

        [JsonProperty("periodFinishDate")]
        public string PeriodFinishDate { get; set; }

        [JsonProperty("forAllTime")]
        public bool ForAllTime { get; set; }

        [JsonIgnore]
        private List<ProcedureInfoModel> _procedureList;

        [JsonProperty("procedureList")]
        public List<ProcedureInfoModel> ProcedureList
        {
            // Created on first read, so the getter never returns null, even after JSON or a caller
            // set it to null.
            get { return _procedureList ?? (_procedureList = new List<ProcedureInfoModel>()); }
            set { _procedureList = value; }
        }
    }
}
