using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	/// <summary>
	/// Сводка по собранию.
	/// </summary>
	public class MeetingAgenda {
		/// <summary>
		/// Дата собрания.
		/// </summary>
		[JsonProperty("датаСобрания")]
		public DateTime MeetingDate { get; set;}

		/// <summary>
		/// Вопросы по собранию.
		/// </summary>
		[JsonProperty("основныеВопросы")]
		public ShortQuestion[] Questions { get; set;}
	}
}
