/*
 * JSON model of one restructuring-plan measure. Name, Description and Deadline start as empty
 * strings, so a new instance serializes them as empty rather than null.
 */
using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.ManagerReportPreview.RestructuringPlan {
	public class Measure {
		[JsonProperty("id")]
		public Guid Id { get; set; }

		[JsonProperty("name")]
		public string Name { get; set; } = "";

		[JsonProperty("description")]
		public string Description { get; set; } = "";

		[JsonProperty("expanses")]
		public decimal Expanses { get; set; }

		[JsonProperty("deadline")]
		public string Deadline { get; set; } = "";

		[JsonProperty("result")]
		public MeasureResult Result { get; set; }
	}
}
