using System;
using System.Collections.Generic;
using App.Claims;

namespace App.Exchange
{
	/// <summary>
	/// Требование в отчете арбитражного управляющего. Агрегированные 
	/// данные по требованиям кредиторов
	/// </summary>
	internal class ClaimExchange
	{
		/// <summary>
		/// Ид требования кредитора
		/// </summary>
		public Guid ClaimId { get; set; }

		/// <summary>
		/// Ид реестра
		/// </summary>
		public Guid RegistryId { get; set; }

		/// <summary>
		/// Наименование кредитора
		/// </summary>
		public string CreditorName { get; set; } = string.Empty;

		/// <summary>
		/// ИНН кредитора
		/// </summary>
		public string CreditorInn { get; set; } = string.Empty;

		/// <summary>
		/// Идентификатор кредитора
		/// </summary>
		public Guid ContactId { get; set; }

		/// <summary>
		/// Сумма требования кредитора
		/// </summary>
		public decimal ClaimSum { get; set; }

		/// <summary>
		/// Список платежей по требованию
		/// </summary>
		public List<PaymentHistory> Histories { get; set; } = new List<PaymentHistory>();

		/// <summary>
		/// Идентификатор группы требований кредиторов
		/// </summary>
		public Guid? ClaimGroupId { get; set; }

		/// <summary>
		/// Номер реестра, в котором присутствует запрошенное требование
		/// </summary>
		public byte Queue { get; set; }

		/// <summary>
		/// Номер очереди, в которой находится требование
		/// </summary>
		public byte Part { get; set; }

		/// <summary>
		/// Дата предъявления требования
		/// </summary>
		public DateTime? ClaimDate { get; set; }

		/// <summary>
		/// Дата включения в реестр кредиторов
		/// </summary>
		public DateTime? DateIn { get; set; }

		/// <summary>
		/// Идентификатор основного требования (если данное требование является дополнительным)
		/// </summary>
		public Guid? ClaimRefId { get; set; }

		/// <summary>
		/// Порядковый номер записи о кредиторе
		/// </summary>
		public long? NumberLine { get; set; }

		/// <summary>
		/// Признак состояния кредиторской задолженности
		/// </summary>
		public long? Status { get; set; }
	}
}
