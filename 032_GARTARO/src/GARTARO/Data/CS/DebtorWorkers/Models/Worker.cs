using System;

namespace GARTARO.Data.CS.DebtorWorkers.Models
{
	/// <summary>
	/// Модель сотрудника
	/// </summary>
	public class Worker: Person
	{
		/// <summary>
		/// ID В БД
		/// </summary>
		public Guid WorkerId { get; set; }

		/// <summary>
		/// СНИЛС сотрудника
		/// </summary>
		public string SNILS { get; set; }

		/// <summary>
		/// В какой должности сотрудник
		/// </summary>
		public string Position { get; set; }

		/// <summary>
		/// Дата уведомления
		/// </summary>
		public DateTime? DateOfNotificate { get; set; }

		/// <summary>
		/// Дата приказа
		/// </summary>
		public DateTime? DateOfOrder { get; set; }

		/// <summary>
		/// Номер приказа
		/// </summary>
		public string OrderNumber { get; set; }

		/// <summary>
		/// Является ли членом трудового коллектива на последнее собрание
		/// </summary>
		public bool IsMemberAssembly { get; set; }

		/// <summary>
		/// ID должника
		/// </summary>
		public Guid DebtorId { get; set; }

		/// <summary>
		/// Трудовые обязанности
		/// </summary>
		public string WorkDescription { get; set; }
	}
}
