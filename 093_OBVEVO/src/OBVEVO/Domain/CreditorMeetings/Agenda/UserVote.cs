using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	/// <summary>
	/// Голос пользователя
	/// </summary>
	public class UserVote {
		/// <summary>
		/// Объект ид
		/// </summary>
		[JsonProperty("id")]
		public Guid Id { get; set; }

		/// <summary>
		/// Голос по вопросу
		/// </summary>
		[JsonProperty("голосПоВопросу")]
		public string VoteQuestion { get; set; }

		/// <summary>
		/// Признак того, что бюллетень недействителен
		/// </summary>
		[JsonProperty("бюллетеньНеДействителен")]
		public bool? IsBulletinNotValid { get; set; }
	}
}
