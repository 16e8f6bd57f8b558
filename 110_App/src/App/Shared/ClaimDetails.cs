/*
 * Data holder for a claim's dates, amounts, references and status, plus a list of OptionalDates
 * entries whose property never returns null.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using App.Data4;
using System;
using System.Collections.Generic;
using System.Linq;

namespace App.Shared
{
    public class ClaimDetails
    {
        public RecordHelper.OwnershipType2 Owner { get; set; }

        public string Subject { get; set; }

        [JsonConverter(typeof(DateConverter))]
        public DateTime StartDate { get; set; }

        [JsonConverter(typeof(DateConverter))]
        public DateTime EndDate { get; set; }

        [JsonConverter(typeof(DateConverter))]
        public DateTime ReportDate { get; set; }

        public string ClaimReference { get; set; }

        [JsonConverter(typeof(DateConverter))]
        public DateTime DueDate { get; set; }
        public string Reference { get; set; }
        public string Description { get; set; }

        [JsonConverter(typeof(DateConverter))]
        public DateTime ClosingDate { get; set; }

        public double Amount { get; set; }

        public string Status { get; set; }

        public string Code { get; set; }

        /// <summary>
        /// Both the getter and the setter turn null or empty input into a new empty List, so
        /// callers can enumerate Entries without a null check. A non-empty sequence is stored as
        /// given, not copied, and Any() enumerates it on each get, which re-runs a deferred query
        /// every time.
        /// </summary>
        public IEnumerable<OptionalDates> Entries
        {
            get
            {
                if (_entries == null || !_entries.Any()) _entries = new List<OptionalDates>();
                return _entries;
            }
            set
            {
                if (value == null || !value.Any()) _entries = new List<OptionalDates>();
                else _entries = value;
            }
        }
        private IEnumerable<OptionalDates> _entries;
    }
}
