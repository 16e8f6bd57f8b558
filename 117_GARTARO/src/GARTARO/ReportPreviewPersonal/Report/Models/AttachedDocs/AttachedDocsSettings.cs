/*
 * JSON model that pairs a procedure type name with its attached documents, under Russian keys.
 */
using Newtonsoft.Json;

namespace GARTARO.ReportPreviewPersonal.Report.Models.AttachedDocs
{
	public class AttachedDocsSettings
	{
		[JsonProperty(PropertyName = "ТипПроцедуры")]
		public string ProcedureTypeName { get; set; }

		[JsonProperty(PropertyName = "СписокДокументов")]
		public ПриложенныйДокумент[] DocumentList { get; set; }
	}
}
