using System;

namespace OBVEVO.Common.CS.Providers
{
	/// <summary>
	/// Класс отражает текущее время для приложения АМА.
	/// </summary>
	public class AMATimeProvider : ITimeProvider
	{
		#region Поля
		/// <summary>
		/// Фактическтое время на начало рабочего дня.
		/// </summary>
		private readonly DateTime now;
		#endregion

		#region Конструкторы

		public AMATimeProvider(DateTime now)
		{
			// A default DateTime means "not given", so the time is taken once at construction and
			// then stays fixed.
			this.now = (now == default(DateTime)) ? DateTime.Now : now;
		}
		#endregion

		#region Методы
		#endregion

		#region Свойства
		/// <summary>
		/// Возвращает текущую фактическую дату.
		/// </summary>
		public DateTime Now
		{
			get { return this.now; }
		}
		#endregion
	}
}
