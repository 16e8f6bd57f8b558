using System.Runtime.Serialization;

namespace OBVEVO.Analytics.Serialization {
	/// <summary>
	/// Only members marked DataMember are serialized, and the Name values bind each property to a
	/// differently named key.
	/// </summary>
	[DataContract]
	public class MimelioContragentData {
		/// <summary>
		/// Id is read from "title", Inn from "stitle" and Ogrn from "address"; the property name
		/// does not match the source key.
		/// </summary>
		[DataMember(Name = "title")]
		public string Id{ set; get; }
		[DataMember(Name = "stitle")]
		public string Inn{ set; get; }
		[DataMember(Name = "address")]
		public string Ogrn{ set; get; }
		[DataMember(Name = "selected_name")]
		public string SelectedName{ set; get; }
	}
}
