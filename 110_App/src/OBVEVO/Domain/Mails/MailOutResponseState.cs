using System.ComponentModel;

namespace OBVEVO.Domain.Mails
{
	/// <summary>
	/// Статус ответа адресата
	/// </summary>
	public enum MailOutResponseState
	{
		/// <summary>
		/// черновик
		/// </summary>
		[Description("Черновик")]
		Draft = 0,

		/// <summary>
		///  - Отправлено
		/// </summary>
		[Description("Отправлено")]
		Sended = 1,		

		/// <summary>
		/// - Ожидает ответа
		/// </summary>
		[Description("Ожидает ответа")]
		WaitingResponse = 2,

		/// <summary>
		/// - Нет ответа 
		/// </summary>
		[Description("Нет ответа")]
		NoResponse = 3,

		/// <summary>
		///  - Ответ получен
		/// </summary>
		[Description("Ответ получен")]
		ResponseReceived = 4,

		/// <summary>
		/// - Возвращено
		/// </summary>
		[Description("Возвращено")]
		Returned = 5

	}
}
