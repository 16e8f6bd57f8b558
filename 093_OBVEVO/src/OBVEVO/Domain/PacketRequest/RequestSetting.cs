using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest {
	/// <summary>
	/// Настройки запроса
	/// </summary>
    public class RequestSetting {

		/// <summary>
		/// Номер настройки
		/// </summary>
		[JsonProperty("settingId")]
		public int SettingId {
			// Auto-property with a default of 0, which is what JSON without "settingId" produces.
			get; set;
		}

		/// <summary>
		/// Название документа
		/// </summary>
		[JsonProperty("documentName")]
		public string DocumentName {
			get { return documentName; }
			set { documentName = value; }
		}

		
		/// <summary>
		/// Тип запроса
		/// </summary>
		[JsonProperty("requestType")]
		public RequestTypeEnum RequestType {
			get { return requestType; }
			set { requestType = value; }
		}


		/// <summary>
		/// На какие дни сроки действия ответов для каждого запроса
		/// </summary>
		[JsonProperty("calendarDays")]
		public short CalendarDays {
			get { return calendarDays; }
			set { calendarDays = value; }
		}

		string documentName;
		RequestTypeEnum requestType;
		short calendarDays;
	}
}
