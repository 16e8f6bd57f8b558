using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Адресат письма
	/// </summary>
	public class ReceiverInfo
    {
        /// <summary>
        /// Основные сведения об организации
        /// </summary>
        [JsonProperty ("orgInfo")]
        public OrganizationInfo OrgInfo { get; set; }
    }
}
