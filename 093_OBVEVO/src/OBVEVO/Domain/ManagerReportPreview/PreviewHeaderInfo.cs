/*
 * JSON model of a report preview header: a header type plus rows of string cells.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace OBVEVO.Domain.ManagerReportPreview {
	public class PreviewHeaderInfo {
		[JsonProperty("headerType")]
		public HeaderDocumentType HeaderType { get ; set; }

		[JsonProperty("headerData")]
		public List<List<string>> HeaderData { get; set; }
	}
}
