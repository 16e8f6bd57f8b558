/*
 * Holds when and where the meeting's results can be viewed: a date, an address, and an optional
 * start and end, each date read and written through InvariantRevertDateConverter.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Member
{

    /// <summary>
    /// Date is non-nullable, so JSON without its key leaves DateTime.MinValue, whereas absent Begin
    /// or End stay null.
    /// </summary>
    public class AbsenteeMeetingResult
    {
        /// <summary>
        /// Дата 
        /// </summary>
        [JsonProperty(PropertyName = "датаНачалаОзнакомленияСРезультатамиСобрания")]
        [JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime Date { set; get; }
        /// <summary>
        /// Место
        /// </summary>
        [JsonProperty(PropertyName = "адресОзнакомленияСРезультатами")]
        public MemberAddress Address { set; get; }
        /// <summary>
        /// Начало
        /// </summary>
        [JsonProperty(PropertyName = "началоОзнакомленияСРезультатами")]
        [JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime? Begin { set; get; }
        /// <summary>
        /// Конец
        /// </summary>
        [JsonProperty(PropertyName = "окончаниеОзнакомленияСРезультатами")]
        [JsonConverter(typeof(InvariantRevertDateConverter))]
        public DateTime? End { set; get; }
    }
}
