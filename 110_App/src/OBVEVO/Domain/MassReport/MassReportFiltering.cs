/*
 * Holds the filter and sort settings for a report list and a container of quarter, manager and
 * report lists. ManagerShortInfo is also the base of SentManagerShortInfo, so its id and fullName
 * keys appear in that type's JSON too.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.MassReport.PacketReport;
using System;

namespace OBVEVO.Domain.MassReport
{
    public class ManagerShortInfo
    {
        [JsonProperty("id")]
        public Guid Id { get; set; }

        [JsonProperty("fullName")]
        public string FullName { get; set; }
    }

    public class MassReportFiltering
    {
        [JsonProperty("quarter")]
        public Quarter Quarter { get; set; }

        [JsonProperty("managerId")]
        public Guid ManagerId { get; set; }

        [JsonProperty("sortPeriodMode")]
        public SortMode SortPeriodMode { get; set; }

        [JsonProperty("sortStatusMode")]
        public SortMode SortStatusMode { get; set; }

        /// <summary>
        /// Nullable, so an absent or null status key leaves it unset instead of the enum's zero
        /// value; the C# name StatusFilter differs from the JSON key status.
        /// </summary>
        [JsonProperty("status")]
        public ReportStatus? StatusFilter { get; set; }

        [JsonProperty("searchQuery")]
        public string SearchQuery { get; set; }
    }

    public class MassReportContent
    {
        /// <summary>
        /// These lowercase property names match their JSON keys; MassReport.Quarter resolves to the
        /// Quarter class in this same namespace.
        /// </summary>
        [JsonProperty("quarters")]
        public System.Collections.Generic.List<MassReport.Quarter> quarters { get; set; }

        [JsonProperty("managers")]
        public System.Collections.Generic.List<ManagerShortInfo> managers { get; set; }

        [JsonProperty("reports")]
        public System.Collections.Generic.List<Report> reports { get; set; }
    }
}
