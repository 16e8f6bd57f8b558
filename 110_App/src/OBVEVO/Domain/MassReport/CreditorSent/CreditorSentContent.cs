/*
 * Bundles the subject, text, procedure and manager details of a creditor mailing with its
 * recipient list, under fixed camelCase keys. Each recipient is a SentReportCreditor, so it
 * carries the creditor id and name from ReportCreditor plus an email and a validity flag.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.MassReport.PacketReport;
using System.Collections.Generic;

namespace OBVEVO.Domain.MassReport.CreditorSent
{
    public class CreditorSentContent
    {
        [JsonProperty("messageSubject")]
        public string MessageSubject { get; set; }

        [JsonProperty("messageText")]
        public string MessageText { get; set; }

        [JsonProperty("procedureName")]
        public string ProcedureName { get; set; }

        [JsonProperty("managerName")]
        public string ManagerName { get; set; }

        [JsonProperty("managerEmail")]
        public string ManagerEmail { get; set; }

        [JsonProperty("hasManagerSign")]
        public bool HasManagerSign { get; set; }

        /// <summary>
        /// Set separately from CreditorList; nothing here ties it to the list's Count.
        /// </summary>
        [JsonProperty("totalCount")]
        public int TotalCount { get; set; }

        /// <summary>
        /// Список кредиторов, которым нужно направить письмо
        /// </summary>
        [JsonProperty("creditorList")]
        public List<SentReportCreditor> CreditorList { get; set; }
    }
}
