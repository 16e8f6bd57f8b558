using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Пакет запросов в банки 
	/// </summary>
	public class BankPacketRequestInfo : PacketRequestInfo
	{
		/// <summary>
		/// None, Blocking and Closing are written by their numeric values unless a converter says
		/// otherwise, so reordering them changes stored meaning.
		/// </summary>
		public enum AccountActionType
		{
			None,
			Blocking,
			Closing
		}

		/// <summary>
		/// Информация о супругах
		/// </summary>
		[JsonProperty ("spouses")]
		public SpouseInfo[] Spouses { get; set; }

		/// <summary>
		/// Банки, обслуживающие основные счета должника
		/// </summary>
		[JsonProperty ("mainBanks")]
		public BankOrganizationInfo[] MainBanks { get; set; }

		/// <summary>
		/// Начало периода операций. Дата начала операции либо введение процедуры банкротства.
		/// 1 год предшествующий. Не использовать мах дату, если процедуры нет
		/// </summary>
		[JsonProperty ("startPeriodDate")]
		[JsonConverter (typeof (DateConverter))]
		public DateTime? StartPeriodDate { get; set; }

		/// <summary>
		/// Основной счет должника
		/// </summary>
		[JsonProperty ("mainAccount")]
		public AccountRequisitesInfo MainAccount { get; set; }

		/// <summary>
		/// Действие со счетом в запросе о наличии/аресте счетов должника
		/// </summary>
		[JsonProperty ("debtorAccountAction")]
		public AccountActionType DebtorAccountAction { get; set; } = AccountActionType.Blocking;
	}
}
