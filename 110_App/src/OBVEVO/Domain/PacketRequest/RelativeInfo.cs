using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.DebtorFamily;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Супруг/ребенок должника
	/// </summary>
	public class RelativeInfo : PersonInfo
	{
		/// <summary>
		/// Родственное отношение
		/// </summary>
		[JsonProperty ("relationship")]
		public RelationshipType Relationship { get; set; }

		/// <summary>
		/// Совместно проживающий с должником
		/// </summary>
		[JsonProperty ("isDependent")]
		public bool IsDependent { get; set; }

		/// <summary>
		/// Адрес
		/// </summary>
		[JsonProperty ("address")]
		public AddressModel Address { get; set; } = new AddressModel ();
	}
}
