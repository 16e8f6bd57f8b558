using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest {
	/// <summary>
	/// Информация о сводном пакете запросов
	/// </summary>
    public class UnionPacketRequestInfo:PacketRequestInfo {

		/// <summary>
		/// Какие запросы выбраны
		/// </summary>
		[JsonProperty("selectedRequests")]
		public RequestTypeEnum[] SelectedRequests {
			get { return requestTypes; }
			set { requestTypes = value; }
		}

		/// <summary>
		/// Супруги
		/// </summary>
		[JsonProperty("spouses")]
		public SpouseInfo[] Spouses {
			get { return spouses; }
			set { spouses = value; }
		}

		/// <summary>
		/// Дети
		/// </summary>
		[JsonProperty("children")]
		public ChildInfo[] Children {
			get { return children; }
			set { children = value; }
		}

		/// <summary>
		/// Только супруги - если нет детей
		/// </summary>
		[JsonProperty("isOnlySpouses")]
		public bool IsOnlySpouses {
			// Defaults to false; Spouses and Children stay null until assigned, so consumers see
			// null, not empty arrays.
			get; set;
		}

		RequestTypeEnum[] requestTypes;
		SpouseInfo[] spouses;
		ChildInfo[] children;
	}
}
