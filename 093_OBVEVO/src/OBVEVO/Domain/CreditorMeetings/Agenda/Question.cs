using Newtonsoft.Json;
using OBVEVO.Domain.CreditorMeetings.Converters;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	/// <summary>
	/// Вопрос.
	/// </summary>
	public class Question: ShortQuestion {
		/// <summary>
		/// Короткое название.
		/// </summary>
		[JsonProperty("короткоеНазвание")]
		public string? ShortTitle { get; set;}

		/// <summary>
		/// Статус вопроса.
		/// </summary>
		[JsonProperty("статусВопроса")]
		public string? Status { get; set;}

		/// <summary>
		/// Принятое решение.
		/// </summary>
		[JsonProperty("принятоеРешение")]
		public string? AcceptedDecision { get; set;}

		/// <summary>
		/// Голосование по вопросу.
		/// </summary>
		[JsonProperty("голосованиеПоВопросу")]
		[JsonConverter(typeof(EmptyObjToDefaultObjectConverter<DefaultVote>))]
		public DefaultVote Vote { get; set;} = new DefaultVote();

		/// <summary>
		/// Привязка заявки ко доп. вопросу.
		/// </summary>
		[JsonProperty("привязкаЗаявкиКдопВопросу")]
		public Guid? LinkSuggestionToAdditional { get; set; }

		/// <summary>
		/// Номер в списке.
		/// </summary>
		[JsonProperty("номерВсписке")]
		public string? ListNumber { get; set;}

		/// <summary>
		/// Ид.
		/// </summary>
		[JsonProperty("ид")]
		public Guid Id { get; set; }
	}
}
