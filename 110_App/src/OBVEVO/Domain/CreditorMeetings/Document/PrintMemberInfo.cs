using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Document
{
	/// <summary>
	/// Информация об участнике для формирования печатных документов
	/// </summary>
	public class PrintMemberInfo
	{
		/// <summary>
		/// Уид
		/// </summary>
		[JsonProperty("id")]
		public Guid Id { get; set; }
		/// <summary>
		/// Тип
		/// </summary>
		[JsonProperty("type")]
		public string TypeName { get; set; }
		/// <summary>
		/// Полное имя
		/// </summary>
		[JsonProperty("fullName", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate)]
		public string FullName { get; set; }

		/// <summary>
		/// With IgnoreAndPopulate a null address is left out when writing, and a missing key leaves
		/// the default null when reading.
		/// </summary>
		[JsonProperty("address", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate)]
		public string Address { get; set; }
	}
}
