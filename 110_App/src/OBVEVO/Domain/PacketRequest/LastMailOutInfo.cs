using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Информация о последних исходящих номерах
	/// </summary>
	public class LastMailOutInfo
	{
		/// <summary>
		/// Последний исходящий входящий номер
		/// </summary>
		[JsonProperty("lastNumber")]
		public int LastNumber { get; set; }

		/// <summary>
		/// Всего документов
		/// </summary>
		[JsonProperty("mailCount")]
		public int MailCount { get; set; }
		
		/// <summary>
		/// Всего документов в текущем году
		/// </summary>
		[JsonProperty("mailCountInYear")]
		public int MailCountInYear { get; set; }

		/// <summary>
		/// Маска исходящего номера
		/// </summary>
		[JsonProperty("mailOutMask")]
		public string MailOutMask { get; set; }
	}
}
