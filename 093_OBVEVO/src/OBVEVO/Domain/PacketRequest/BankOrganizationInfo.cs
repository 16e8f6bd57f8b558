using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Расширенный объект с информацией о кредитной организации
	/// </summary>
	public class BankOrganizationInfo : OrganizationInfo
	{
		/// <summary>
		/// БИК
		/// </summary>
		[JsonProperty("bik")]
		public string BIK { get; set; }
	}
}
