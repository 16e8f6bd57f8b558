using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	/// <summary>
	/// Кредитор кандидат.
	/// </summary>
	public class CreditorCandidate {
		/// <summary>
		/// Признак того, что бюллетень не валидный
		/// </summary>
		[JsonProperty("бюллетеньНеДействителен")]
		public bool IsBulletinNotValid { get; set;}

		/// <summary>
		/// Кредитор.
		/// </summary>
		[JsonProperty("кредитор")]
		public ShortCreditorInfo Creditor { get; set;}

		/// <summary>
		/// Кандидат.
		/// </summary>
		[JsonProperty("кандидат")]
		public string CandidateName { get; set;}

		/// <summary>
		/// Количество голосов.
		/// </summary>
		[JsonProperty("количествоГолосов")]
		public string VoteCount { get; set;}
	}
}
