namespace OBVEVO.Domain.CreditorMeetings.Claim
{
	using System;
	using Newtonsoft.Json;

	/// <summary>
	/// Each new instance gets a fresh Id. A deserialized "id" overwrites it, so a missing key gives
	/// a new random Id instead of an empty one.
	/// </summary>
	public class ClaimGroup
	{
		/// <summary>
		///  Id
		/// </summary>
		[JsonProperty("id")]
		public Guid Id { get; set; } = Guid.NewGuid();
		/// <summary>
		/// Признак наличия права на голос
		/// </summary>
		[JsonProperty("правоГолоса")]
		public bool CanVote { get; set; }
		/// <summary>
		/// Признак присутствия на собрании
		/// </summary>
		[JsonProperty("зарегистрирован")]
		public bool IsRegistred { get; set; }
		/// <summary>
		/// ФИО Представителя
		/// </summary>
		[JsonProperty("ФИОПредставителя", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
		public string RepresentativeName { get; set; }
		/// <summary>
		/// Реквизит документа
		/// </summary>
		[JsonProperty("реквизитыДокумента", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate, NullValueHandling = NullValueHandling.Ignore)]
		public string Document { get; set; }
		/// <summary>
		/// Сумма заявленных требований
		/// </summary>
		[JsonProperty("требованияСумма")]
		public ClaimSum ClaimSum { get; set; }
		/// <summary>
		/// Id сокредиторов
		/// </summary>
		[JsonProperty("idСокредиторов")]
		public Guid[] CoCreditorIds { get; set; }
		/// <summary>
		/// Признак является сосктдитором (есть в списке сокредиторов у остальных кредиторов)
		/// </summary>
		[JsonProperty("isCoCreditors")]
		public bool IsCoCreditors { get; set; }
	}

	/// <summary>
	/// Сумма заявленных требований
	/// </summary>
	public class ClaimSum
	{
		/// <summary>
		/// Залоговая сумма
		/// </summary>
		[JsonProperty("залоговаяСумма")]
		public decimal? Deposit { get; set; }
		/// <summary>
		/// Не залоговая сумма
		/// </summary>
		[JsonProperty("неЗалоговаяСумма")]
		public decimal? NotDeposit { get; set; }
		/// <summary>
		/// Признак не всех кредитов выступающих за данное решение
		/// </summary>
		[JsonProperty("голосуютНеВсеТребования")]
		public bool NotAllVote { get; set; }
	}
}
