/*
 * Lightweight meeting row used for meeting lists, mapped from snake_case JSON keys plus one
 * Cyrillic key for the building name. Unlike Meeting, MeetingDate has no custom converter, so
 * Json.NET's default date handling applies. The optional flags are nullable, so callers can tell
 * an unknown value from false.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Domain.CreditorMeetings.Converters;
using OBVEVO.Domain.CreditorMeetings.Member;
using System;

namespace OBVEVO.Domain.CreditorMeetings
{
    /// <summary>
    /// Краткая информация о собрании используемая для вывода списка собраний
    /// </summary>
    public class ShortMeeting
    {
        /// <summary>
        /// Идентификатор собрания
        /// </summary>
        [JsonProperty("assembly_id")]
        public Guid Id { get; set; }

        /// <summary>
        /// Дата проведения собрания
        /// </summary>
        [JsonProperty("assembly_date")]
        public DateTime MeetingDate { get; set; }

        /// <summary>
        /// Собрание заочного типа
        /// </summary>
        [JsonProperty("is_absentee", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public bool? IsAbsentee { get; set; }

        /// <summary>
        /// Because IgnoreAndPopulate uses the default null, a missing key and a JSON null both
        /// leave this null, and a null value is left out when writing.
        /// </summary>
        [JsonProperty("is_current", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public bool? IsCurrent { get; set; }

        [JsonProperty("наименованиеОбъекта", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public string BuildingName { get; set; }

        [JsonProperty("is_repeated", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
        public bool? IsRepeated { get; set; }
    }
}
