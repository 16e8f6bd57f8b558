/*
 * Holds four JSON shapes for mass reports: a manager's id and name, a set of filter and sort
 * choices, a bundle of quarters, managers and reports, and print parameters naming one procedure
 * and a template string. Every property is bound to JSON through its attribute key.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;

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
        /// <summary>
        /// A plain Guid, so a missing managerId deserializes as Guid.Empty rather than null.
        /// </summary>
        [JsonProperty("managerId")]
        public Guid ManagerId { get; set; }
        [JsonProperty("sortPeriodMode")]
        public SortMode SortPeriodMode { get; set; }
        [JsonProperty("sortStatusMode")]
        public SortMode SortStatusMode { get; set; }
        /// <summary>
        /// Nullable, so a missing key or JSON null leaves it null; the C# name differs from its
        /// JSON key "status".
        /// </summary>
        [JsonProperty("status")]
        public ReportStatus? StatusFilter { get; set; }
        [JsonProperty("searchQuery")]
        public string SearchQuery { get; set; }
    }

    public class MassReportContent
    {
        /// <summary>
        /// These lower-case property names do not matter to JSON, because the attribute keys decide
        /// the wire names.
        /// </summary>
        [JsonProperty("quarters")]
        public List<Quarter> quarters { get; set; }
        [JsonProperty("managers")]
        public List<ManagerShortInfo> managers { get; set; }
        [JsonProperty("reports")]
        public List<Report> reports { get; set; }
    }

    public class PrintParams
    {
        [JsonProperty("manProcId")]
        public Guid ManProcId { get; set; }
        [JsonProperty("template")]
        public string Template { get; set; }
        [JsonProperty("needToConfirm")]
        public bool NeedToConfirm { get; set; }
    }
}
