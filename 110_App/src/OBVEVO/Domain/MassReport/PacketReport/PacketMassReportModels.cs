/*
 * Models reports split per creditor. PacketReport adds a creditor id and name to Report,
 * PacketReportContent pairs the report list with the creditor list, and PacketReportFiltering
 * carries the creditor selection, status, filtration type and procedure sort order.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;

namespace OBVEVO.Domain.MassReport.PacketReport
{
    public class PacketReport : Report
    {
        [JsonProperty("creditorId")]
        public Guid CreditorId { get; set; }

        [JsonProperty("creditorName")]
        public string CreditorName { get; set; }
    }

    public class PacketReportContent
    {
        [JsonProperty("reports")]
        public List<PacketReport> Reports { get; set; }

        [JsonProperty("creditors")]
        public List<ReportCreditor> Creditors { get; set; }
    }

    public class PacketReportFiltering
    {
        /// <summary>
        /// Plain strings, unlike the Guid CreditorId fields; Status below is non-nullable, so a
        /// missing key yields the enum's zero value.
        /// </summary>
        [JsonProperty("creditors")]
        public string[] Creditors { get; set; }

        [JsonProperty("status")]
        public ReportStatus Status { get; set; }

        [JsonProperty("creditorFiltrationType")]
        public CreditorFiltrationType CreditorFiltrationType { get; set; }

        [JsonProperty("isSortProceduresAsc")]
        public bool IsSortProceduresAsc { get; set; }
    }

    /// <summary>
    /// Base of SentReportCreditor, which adds email fields to the same JSON object.
    /// </summary>
    public class ReportCreditor
    {
        [JsonProperty("creditorId")]
        public Guid CreditorId { get; set; }

        [JsonProperty("creditorName")]
        public string CreditorName { get; set; }
    }
}
