using System;
using System.Runtime.Serialization;

namespace GALRIRIX.Interop.Application1C.Import
{
	/// <summary>
	/// Ошибка закрытия 1С.
	/// </summary>
	[Serializable]
	public class Close1CException : ApplicationException
	{
		/// <summary>
		/// Конструктор.
		/// </summary>
		public Close1CException() : base() {}

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="message">Сообщение</param>
		public Close1CException(String message) : base(message) {}

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="message">Сообщение</param>
		/// <param name="innerException">Вложенное исключение</param>
		public Close1CException(String message, Exception innerException) : base(message, innerException) {}

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="info">Данные об исключении</param>
		/// <param name="context">Содержимое потока</param>
		public Close1CException(SerializationInfo info, StreamingContext context) : base(info, context) {}
	}

	/// <summary>
	/// Дата вне расчетного периода
	/// </summary>
	[Serializable]
	public class DateOutRangeCalculatedPeriodException : ApplicationException
	{
		/// <summary>
		/// Конструктор.
		/// </summary>
		public DateOutRangeCalculatedPeriodException() : base() {}

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="message">Сообщение</param>
		public DateOutRangeCalculatedPeriodException(String message) : base(message) {}

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="message">Сообщение</param>
		/// <param name="innerException">Вложенное исключение</param>
		public DateOutRangeCalculatedPeriodException(String message, Exception innerException) : base(message, innerException) {}
	}
}
