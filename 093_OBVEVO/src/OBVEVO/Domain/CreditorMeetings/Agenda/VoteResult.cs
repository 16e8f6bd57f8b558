/*
 * Holds four string values for one vote variant. Without JsonProperty attributes, the property
 * names serve as the JSON keys.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	public class VoteResult {
		public string НазваниеВарианта { get; set;}

		public string ЗначениеОтвета { get; set;}

		public string КоличествоГолосов { get; set;}

		public string ТребованияСумма { get; set;}
	}
}
