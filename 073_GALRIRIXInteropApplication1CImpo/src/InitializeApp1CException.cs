using System;
using System.Runtime.Serialization;

namespace GALRIRIX.Interop.Application1C.Import
{
	/// <summary>
	/// Ошибка инициализации 1С.
	/// </summary>
	[Serializable]
	public class InitializeApp1CException : ApplicationException
	{
		/// <summary>
		/// Конструктор.
		/// </summary>
		public InitializeApp1CException() : base() {}

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="message">Сообщение</param>
		public InitializeApp1CException(String message) : base(message) {}

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="message">Сообщение</param>
		/// <param name="innerException">Вложенное исключение</param>
		public InitializeApp1CException( String message, Exception innerException) : base(message, innerException) {}

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="info">Данные об исключении</param>
		/// <param name="context">Содержимое потока</param>
		public InitializeApp1CException(SerializationInfo info, StreamingContext context) : base(info, context) {}
	}
}
