/*
 * Holds where and when the results of an absentee meeting can be reviewed. Each date passes
 * through InvariantRevertDateConverter in both directions.
 */
namespace OBVEVO.Domain.CreditorMeetings.Member
{
	using System;
	using Newtonsoft.Json;
	using Domain.Converters.JsonConverters;

	/// <summary>
	/// Результат заочного собрания
	/// </summary>
	public class AbsenteeMeetingResult
	{
		/// <summary>
		/// Дата
		/// </summary>
		[JsonProperty("датаНачалаОзнакомленияСРезультатамиСобрания")]
		[JsonConverter(typeof(Domain.Converters.JsonConverters.InvariantRevertDateConverter))]
		public DateTime Date { get; set; }

		/// <summary>
		/// Место (электронной публикации) протокола о результатах заочного собрания: 
		/// </summary>
		[JsonProperty("адресОзнакомленияСРезультатами")]
		public MemberAddress Address { get; set; }

		/// <summary>
		/// Begin and End are nullable, unlike Date, so a missing or null value leaves them null; a
		/// missing Date stays at DateTime.MinValue.
		/// </summary>
		[JsonProperty("началоОзнакомленияСРезультатами")]
		[JsonConverter(typeof(Domain.Converters.JsonConverters.InvariantRevertDateConverter))]
		public DateTime? Begin { get; set; }

		[JsonProperty("окончаниеОзнакомленияСРезультатами")]
		[JsonConverter(typeof(Domain.Converters.JsonConverters.InvariantRevertDateConverter))]
		public DateTime? End { get; set; }

	}
}
