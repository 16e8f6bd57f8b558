namespace OBVEVO.Domain.PacketRequest {
	/// <summary>
	/// Информация о получателе запроса
	/// </summary>
    public class ReceiverInfo {

		/// <summary>
		/// Информация о компании
		/// </summary>
        [Newtonsoft.Json.JsonProperty("orgInfo")]
        public OrganizationInfo OrgInfo {
            get { return orgInfo; }
            set { orgInfo = value; }
        }
        OrganizationInfo orgInfo;
    }
}
