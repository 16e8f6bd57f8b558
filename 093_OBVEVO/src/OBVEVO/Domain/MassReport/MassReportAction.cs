/*
 * Carries a batch of reports together with one requested status and two flags. The status is
 * nullable, so a payload may omit it or send null.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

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
