using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Объединенный пакет запросов. 
	/// В одном пакете запрашиваемые сведения будут содержать запросы: «в ЗАГС», «запрос в Росреестр» (обесточен),
	/// «запрос в Пенсионный фонд», «запрос в Фонд социального страхования", « запрос в Госавтоинспекцию»
	/// </summary>
	public class UnionPacketRequestInfo : PacketRequestInfo
	{
		/// <summary>
		/// Запросы выбранные пользователем для отправки
		/// </summary>
		[JsonProperty ("selectedRequests")]
		public RequestTypeEnum[] SelectedRequests { get; set; }

		/// <summary>
		/// Информация о супругах
		/// </summary>
		[JsonProperty ("spouses")]
		public SpouseInfo[] Spouses { get; set; }

		/// <summary>
		/// Информация о детях
		/// </summary>
		[JsonProperty ("children")]
		public ChildInfo[] Children { get; set; }

		/// <summary>
		/// Только создавать сущности супругов 
		/// </summary>
		[JsonProperty ("isOnlySpouses")]
		public bool IsOnlySpouses { get; set; }
	}
}
