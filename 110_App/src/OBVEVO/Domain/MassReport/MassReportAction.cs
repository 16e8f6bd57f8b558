/*
 * Asks for one action over a set of reports: the reports, a nullable target status that may be
 * omitted, and flags for mass and cancel actions.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace OBVEVO.Domain.MassReport
{
    public class MassReportAction
    {
        [JsonProperty("reportList")]
        public List<Report> ReportList { get; set; }

        [JsonProperty("reportAction")]
        public ReportStatus? ReportAction { get; set; }

        [JsonProperty("isMassAction")]
        public bool IsMassAction { get; set; }
        
        [JsonProperty("isCancelAction")]
        public bool IsCancelAction { get; set; }
    }
}
