using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.ManagerProcedure {
	/// <summary>
	/// Информация о депозите
	/// </summary>
	public class InfoAboutDeposit {
		/// <summary>
		/// Перечислено на депозит
		/// </summary>
		[JsonProperty("наДепозитПеречислено")]
		public double TransferredToDeposit { get; set; }
		/// <summary>
		/// Перечислять в пользу АУ
		/// </summary>
		[JsonProperty("перечислятьВПользуАУ")]
		public bool TransferInFavorOfAU { get; set; }
		/// <summary>
		/// Получили
		/// </summary>
		[JsonProperty("получили")]
		public bool IsReceived { get; set; }
		/// <summary>
		/// Получили сумма
		/// </summary>
		[JsonProperty("получилиСумма")]
		public double ReceivedSum { get; set; }
		/// <summary>
		/// Получили дата
		/// </summary>
		[JsonProperty("получилиДата")]
		public DateTime ReciveDate { get; set; }
		/// <summary>
		/// Мероприятия по депозиту завершены
		/// </summary>
		[JsonProperty("мероприятияПоДепозитуЗавершены")]
		public bool IsDepositActionsFinished { get; set; }
	}
}
