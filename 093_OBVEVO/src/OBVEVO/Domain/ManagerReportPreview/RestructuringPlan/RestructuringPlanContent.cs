/*
 * JSON model of a restructuring plan: Measure items, a confirmation date written through
 * DateConverter, and free text. Measures stays null unless set.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace OBVEVO.Domain.ManagerReportPreview.RestructuringPlan {
	public class RestructuringPlanContent {
		[JsonProperty("measures")]
		public List<Measure> Measures { get; set; }

		[JsonProperty("planConfirmDate")]
		[JsonConverter(typeof(DateConverter))]
		public DateTime PlanConfirmDate { get; set; }

		[JsonProperty("otherInfo")]
		public string OtherInfo { get; set; }
	}
}
