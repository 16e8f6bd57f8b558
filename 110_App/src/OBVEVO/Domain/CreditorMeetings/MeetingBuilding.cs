using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings {
    /// <summary>
    /// Construction object the meeting is tied to; Meeting leaves it out of the JSON when it is
    /// null.
    /// </summary>
    public class MeetingBuilding {
        /// <summary>
        /// Идентификатор объекта строительства
        /// </summary>
        [JsonProperty("building_id")]
        public Guid Id {get; set;}

        /// <summary>
        /// Название объекта строительства
        /// </summary>
        [JsonProperty("наименованиеОбъекта")]
        public string Name {get; set;}

        /// <summary>
        /// Адрес объекта строительства
        /// </summary>
        [JsonProperty("адресОбъекта")]
        public string Address {get; set;}
    }
}
