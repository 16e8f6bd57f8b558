/*
 * Extends ReportCreditor with an email address and a validity flag, both under fixed camelCase
 * JSON keys.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.MassReport.PacketReport;

namespace OBVEVO.Domain.MassReport.CreditorSent
{
    public class SentReportCreditor : ReportCreditor
    {
        [JsonProperty("email")]
        public string Email { get; set; }

        [JsonProperty("isValidEmail")]
        public bool IsValidEmail { get; set; }
    }
}
