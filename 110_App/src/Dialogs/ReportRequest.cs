/*
 * JSON that ExportReportForm.LoadRecords deserializes, mapped by the JsonProperty names: period
 * bounds read through DateConverter, chapter entries with a name and a checked flag, and the
 * selected procedure Guids.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;
using System.Collections.Generic;

namespace Dialogs
{
    public class ReportRequest
    {
        [JsonProperty("periodStart")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime PeriodStart { get; set; }

        [JsonProperty("periodEnd")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime PeriodEnd { get; set; }
        [JsonProperty("chapters")]
        public List<ChapterItem> Chapters { get; set; }

        [JsonProperty("procedures")]
        public List<Guid> Procedures { get; set; }
    }
    public class ChapterItem
    {
        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("isChecked")]
        public bool IsChecked { get; set; }
    }
}
