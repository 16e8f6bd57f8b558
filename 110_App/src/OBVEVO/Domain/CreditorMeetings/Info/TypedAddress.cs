using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Info
{
	/// <summary>
	/// Типизированный адрес для уведомлений
	/// </summary>
	public class TypedAddress
	{
		/// <summary>
		/// Название типа адреса
		/// </summary>
		[JsonProperty("typeName")]
		public string TypeName { get; set; }

		/// <summary>
		/// Адрес
		/// </summary>
		[JsonProperty("address")]
		public Member.MemberAddress Address { get; set; }
	}
}
