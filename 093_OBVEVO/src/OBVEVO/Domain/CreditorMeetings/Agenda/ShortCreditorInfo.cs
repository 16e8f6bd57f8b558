using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	/// <summary>
	/// Сокращённая информация о кредиторе.
	/// </summary>
	public class ShortCreditorInfo {
		/// <summary>
		/// ИД кредитора.
		/// </summary>
		[JsonProperty("id")]
		public Guid? Id { get; set;}

		/// <summary>
		/// Краткое наименование кредитора.
		/// </summary>
		[JsonProperty("наименование")]
		public string Name { get; set; }
	}
}
