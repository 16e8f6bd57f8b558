using Newtonsoft.Json;
using OBVEVO.Domain.CreditorMeetings.Converters;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	/// <summary>
	/// Сокращённый вопрос.
	/// </summary>
	public class ShortQuestion {
		/// <summary>
		/// Название вопроса.
		/// </summary>
		[JsonProperty("названиеВопроса")]
		public string Title { get; set;} = string.Empty;

		/// <summary>
		/// Тип бюллетеня.
		/// </summary>
		[JsonProperty("типБюллетеня")]
		public string BulletinType { get; set;}

		/// <summary>
		/// Тип расчета голосов.
		/// </summary>
		[JsonProperty("типРасчетаГолосов")]
		public string VoteCalculationType { get; set;}

		/// <summary>
		/// Учет голосов залоговых кредиторов.
		/// </summary>
		[JsonProperty("учетГолосовЗалогКредиторов")]
		public bool IsVoteCountingMortgageCreditor { get; set;}

		/// <summary>
		/// Признак того, что вопрос не требует голосования.
		/// </summary>
		[JsonProperty("вопросБезГолосования")]
		public bool IsWithoutVote { get; set;}

		/// <summary>
		/// Признак того, что вопрос не требует голосования установлен.
		/// </summary>
		[JsonProperty("вопросБезГолосованияУстановлен")]
		public string? WithoutVoteSelected { get; set;}

		/// <summary>
		/// Формулировка решения.
		/// </summary>
		[JsonProperty("формулировкаРешения")]
		public string Decision { get; set;}

		/// <summary>
		/// Формулировка ответа.
		/// </summary>
		[JsonProperty("формулировкаОтвета")]
		public string[] Answer { get; set;}

		/// <summary>
		/// Включен в повестку.
		/// </summary>
		[JsonProperty("включенВповестку")]
		public bool IsInAgenda { get; set;}

		/// <summary>
		/// Свойство отвечает за то, для какой цели мы создаем вопросы
		/// </summary>
		[JsonProperty("типСоздания")]
		public object? CreateType { get; set; } = null;
	}
}
