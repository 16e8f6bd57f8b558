using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	/// <summary>
	/// Groups questions into main, additional and suggestion lists, each under its own JSON field.
	/// </summary>
	public class SortedQuestions {
		/// <summary>
		/// Основные вопросы.
		/// </summary>
		[JsonProperty("основныеВопросы")]
		public Question[] MainQuestions { get; set;}

		/// <summary>
		/// Дополнительные вопросы.
		/// </summary>
		[JsonProperty("дополнительныеВопросы")]
		public Question[] AdditionalQuestions { get; set;}

		/// <summary>
		/// Заявки.
		/// </summary>
		[JsonProperty("заявки")]
		public Question[] Suggestions { get; set; }
	}
}
