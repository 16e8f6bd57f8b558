namespace OBVEVO.Domain.PacketRequest
{
	using Newtonsoft.Json;
	using OBVEVO.Domain.Converters.JsonConverters;
	using System;

	/// <summary>
	/// Полныя информация для заполнения заявки в кредитную организацию
	/// </summary>
	public class BankPacketRequestInfo : PacketRequestInfo
	{
		/// <summary>
		/// Список объектов с информацией о супруге\супруге
		/// </summary>
		[JsonProperty("spouses")]
		public SpouseInfo[] Spouses { get; set; }

		/// <summary>
		/// Список кредитных организаций, где у должника открыты счета
		/// </summary>
		[JsonProperty("mainBanks")]
		public BankOrganizationInfo[] MainBanks { get; set; }

		/// <summary>
		/// Начальная дата периода истории операций
		/// </summary>
		[JsonProperty("startPeriodDate")]
		[JsonConverter(typeof(DateConverter))]
		public DateTime? StartPeriodDate { get; set; }

		/// <summary>
		/// действие с счетом должника
		/// </summary>
		[JsonProperty("debtorAccountAction")]
		public AccountActionType DebtorAccountAction { get; set; } = AccountActionType.Blocking;

		/// <summary>
		/// Основной счет должника
		/// </summary>
		[JsonProperty("mainAccount")]
		public AccountRequisitesInfo MainAccount { get; set; }

		/// <summary>
		/// Типы действий со счетом
		/// </summary>
		public enum AccountActionType
		{
			/// <summary>
			/// None is zero and is what a missing or zero JSON value deserializes to, while a new
			/// request defaults to Blocking through the property initializer.
			/// </summary>
			None = 0,
			Blocking,
			Closing
		}
    }
}
