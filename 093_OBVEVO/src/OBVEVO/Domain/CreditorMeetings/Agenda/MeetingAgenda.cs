using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Data;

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

		public MeetingAgenda() { }

		/// <summary>
		/// A stored meeting (a row of the Assembly table): its date and the main questions of the
		/// agenda kept in its json column.
		/// </summary>
		public MeetingAgenda(DataRow assembly) {
			MeetingDate = (DateTime)assembly["assembly_date"];
			var json = assembly.IsNull("json") ? null : (string)assembly["json"];
			var questions = string.IsNullOrEmpty(json) ? null : JObject.Parse(json)["вопросы"]?["основныеВопросы"];
			Questions = questions == null || questions.Type != JTokenType.Array ? new ShortQuestion[0] : questions.ToObject<ShortQuestion[]>();
		}
	}
}
