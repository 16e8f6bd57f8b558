/*
 * Data contract for a manager record whose properties map to the lowercase keys listed, some of
 * them differing from their C# names.
 */
using System.Runtime.Serialization;

namespace OBVEVO.Analytics.Serialization {
	[DataContract]
	public class MimelioManager {
		[DataMember(Name = "inn")]
		public string Inn{ set; get; }
		/// <summary>
		/// Fio has no DataMember, so it is computed rather than serialized. Null parts join as
		/// empty text, so "A", "B" and null give "A B " with a trailing space.
		/// </summary>
		public string Fio => LastName + " " + FirstName + " " + MiddleName;

		[DataMember(Name = "au_regnum")]
		public string EfrsbNum{ set; get; }
		[DataMember(Name = "last_name")]
		public string LastName{ set; get; }
		[DataMember(Name = "first_name")]
		public string FirstName{ set; get; }
		[DataMember(Name = "middle_name")]
		public string MiddleName{ set; get; }
		[DataMember(Name = "sro_title")]
		public string SroTitle{ set; get; }
		[DataMember(Name = "sro_stitle")]
		public string SroName{ set; get; }
		[DataMember(Name = "sro_regnum")]
		public string SroRegNum{ set; get; }
		[DataMember(Name = "sro_inn")]
		public string SroInn{ set; get; }
		[DataMember(Name = "sro_ogrn")]
		public string SroOgrn{ set; get; }
		[DataMember(Name = "sro_adress")]
		public string SroAddress{ set; get; }
		[DataMember(Name = "id_au")]
		public string Id{ set; get; }
	}
}
