using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	/// <summary>
	/// Сводка по процедуре.
	/// </summary>
	public class ProcedureAgenda {
		/// <summary>
		/// Название процедуры.
		/// </summary>
		[JsonProperty("названиеПроцедуры")]
		public string ProcedureName { get; set;}

		/// <summary>
		/// Является ли процедура текущей.
		/// </summary>
		[JsonProperty("текущая")]
		public bool IsCurrent { get; set;}

		/// <summary>
		/// Закрыта ли процедура.
		/// </summary>
		[JsonProperty("закрыт")]
		public bool IsClosed { get; set;}

		/// <summary>
		/// Собрания.
		/// </summary>
		[JsonProperty("собрания")]
		public MeetingAgenda[] MeetingAgenda { get; set;}
	}
}
