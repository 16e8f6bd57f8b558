/*
 * Describes who initiated a meeting: an id, a type, name parts and sex. Every name field and Sex
 * is skipped on output when null. On reading, a missing key leaves that property null.
 */
namespace OBVEVO.Domain.CreditorMeetings.Initiator
{
	using System;
	using Newtonsoft.Json;

	public class MeetingInitiator
	{
		/// <summary>
		/// The id is kept as a string, not a Guid, so any text the JSON holds is accepted.
		/// </summary>
		[JsonProperty("id")]
		public string Id { get; set; }

		[JsonProperty("initiatorType")]
		public InitiatorType InitiatorType { get; set; }

		/// <summary>
		/// Фамилия Имя Отчество
		/// </summary>
		[JsonProperty("fullName", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
		public string FullName { get; set; }

		/// <summary>
		/// Фамилия И.О.
		/// </summary>
		[JsonProperty("shortName", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
		public string ShortName { get; set; }

		/// <summary>
		/// Фамилия
		/// </summary>
		[JsonProperty("lastName", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
		public string LastName { get; set; }

		/// <summary>
		/// Имя
		/// </summary>
		[JsonProperty("firstName", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
		public string FirstName { get; set; }

		/// <summary>
		/// Отчество
		/// </summary>
		[JsonProperty("middleName", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
		public string MiddleName { get; set; }

		/// <summary>
		/// Пол (м/ж)
		/// </summary>
		[JsonProperty("sex", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
		public Boolean? Sex { get; set; }
	}
}
