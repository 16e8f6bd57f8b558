using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	/// <summary>
	/// Вариант голосования по вопросу.
	/// </summary>
	public class VoteVariant {
		/// <summary>
		/// Наименование варианта.
		/// </summary>
		[JsonProperty("названиеВарианта")]
		public string VariantName { get; set;}

		/// <summary>
		/// Значение ответа.
		/// </summary>
		[JsonProperty("значениеОтвета")]
		public string AnswerValue { get; set;}

		/// <summary>
		/// Количество голосов.
		/// </summary>
		[JsonProperty("количествоГолосов")]
		public string VoteCount { get; set;}

		/// <summary>
		/// Сумма требований.
		/// </summary>
		[JsonProperty("требованияСумма")]
		public string ClaimSum { get; set;}
	}
}
