using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Общая настройка на запрос. Пример Документ, Срок ответа
	/// </summary>
	public class RequestSetting
	{
		/// <summary>
		/// Номер настройки
		/// </summary>
		[JsonProperty ("settingId")]
		public int SettingId { get; set; }

		/// <summary>
		/// Документ
		/// </summary>
		[JsonProperty ("documentName")]
		public string DocumentName { get; set; }

		/// <summary>
		/// Тип запроса
		/// </summary>
		[JsonProperty ("requestType")]
		public RequestTypeEnum RequestType { get; set; }

		/// <summary>
		/// Срок ответа в календарных днях
		/// </summary>
		[JsonProperty ("calendarDays")]
		public short CalendarDays { get; set; }
	}
}
