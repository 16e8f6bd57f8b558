using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.DebtorFamily;

namespace OBVEVO.Domain.PacketRequest {
	/// <summary>
	/// Информация о члене семьи
	/// </summary>
    public class RelativeInfo : PersonInfo {

		/// <summary>
		/// Член семьи проживает вместе с должником
		/// </summary>
		[JsonProperty("isDependent")]
		public bool IsDependent {
			get { return isDependent; }
			set { isDependent = value; }
		}
		
		
		/// <summary>
		/// Родственные отношения с должником
		/// </summary>
		[JsonProperty("relationship")]
		public RelationshipType Relationship {
			get { return relationship; }
			set { relationship = value; }
		}
		/// <summary>
		/// Starts as an empty AddressModel, so "address" is never null on a freshly created
		/// relative.
		/// </summary>
		[JsonProperty("address")]
		public AddressModel Address {
			get { return address; }
			set { address = value; }
		}
		
		bool isDependent;
		/// <summary>
		/// An unset value serializes as the enum's zero member, not as a missing field.
		/// </summary>
		RelationshipType relationship;
		AddressModel address = new AddressModel();
	}
}
