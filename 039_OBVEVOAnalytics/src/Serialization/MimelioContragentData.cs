/*
 * Data contract for one contragent entry, where each property is serialized only through its
 * DataMember attribute under the lowercase key named there.
 */
using System.Runtime.Serialization;

namespace OBVEVO.Analytics.Serialization {
	[DataContract]
	public class MimelioContragentData {
		[DataMember(Name = "id")]
		public string Id{ set; get; }
		[DataMember(Name = "inn")]
		public string Inn{ set; get; }
		[DataMember(Name = "ogrn")]
		public string Ogrn{ set; get; }
		[DataMember(Name = "selected_name")]
		public string SelectedName{ set; get; }
	}
}
