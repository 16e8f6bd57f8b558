using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Банк, обслуживающий основные счета должника
	/// </summary>
	public class BankOrganizationInfo : OrganizationInfo
	{
		/// <summary>
		/// БИК
		/// </summary>
		[JsonProperty ("bik")]
		public string BIK { get; set; }
	}
}
