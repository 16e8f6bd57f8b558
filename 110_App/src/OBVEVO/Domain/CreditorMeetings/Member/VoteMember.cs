using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;

namespace OBVEVO.Domain.CreditorMeetings.Member
{
	/// <summary>
	/// Участник голосования
	/// </summary>
	public class VoteMember : NotifyMember
	{
		/// <summary>
		/// Признак физ. лица
		/// </summary>
		[JsonProperty("физЛицо")]
		public bool IsPerson { get; set; } = true;
		/// <summary>
		/// Признак наличия права на голос
		/// </summary>
		[JsonProperty("правоГолоса")]
		public bool CanVote { get; set; }

		/// <summary>
		/// Признак присутствия на собрании
		/// </summary>
		[JsonProperty("зарегистрирован")]
		public bool IsRegistred { get; set; }
	}
}
