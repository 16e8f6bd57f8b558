using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	/// <summary>
	/// Шапка кандидата.
	/// </summary>
	public class CandidateHead {
		/// <summary>
		/// Имя кредитора.
		/// </summary>
		[JsonProperty("кредитор")]
		public string CreditorName { get; set;}

		/// <summary>
		/// Кандидат.
		/// </summary>
		[JsonProperty("кандидат")]
		public string CandidateName { get; set;}

		/// <summary>
		/// Количество голосов.
		/// </summary>
		[JsonProperty("количествоГолосов")]
		public double VoteCount { get; set;}
	}
}
