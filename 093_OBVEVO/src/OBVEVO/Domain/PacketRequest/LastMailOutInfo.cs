using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest {
	/// <summary>
	/// Информация о последнем исходящем номере запроса
	/// </summary>
    public class LastMailOutInfo {
		/// <summary>
		/// Последний исходящий номер
		/// </summary>
		[JsonProperty("lastNumber")]
		public int LastNumber {
			get { return lastNumber; }
			set { lastNumber = value; }
		}

		/// <summary>
		/// Общее количество запросов в организации
		/// </summary>
		[JsonProperty("mailCount")]
		public int MailCount {
			get { return mailCount; }
			set { mailCount = value; }
		}


		/// <summary>
		/// Количество запросов в году
		/// </summary>
		[JsonProperty("mailCountInYear")]
		public int MailCountInYear {
			get { return mailCountInYear; }
			set { mailCountInYear = value; }
		}

		/// <summary>
		/// Маска формирования исходящего номера
		/// </summary>
		[JsonProperty("mailOutMask")]
		public string MailOutMask {
			get { return mailOutMask; }
			set { mailOutMask = value; }
		}

		int lastNumber;
		int mailCount;
		int mailCountInYear;
		string mailOutMask;
	}
}
