using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Info
{
	/// <summary>
	/// Информации о должнике для поиска в реестре прав
	/// </summary>
	public class RosreestrSearchInfo
	{
		/// <summary>
		/// ИННдолжника
		/// </summary>
		[JsonProperty("иннДолжника")]
		public string DebtorINN { get; set; }

		/// <summary>
		/// Адрес должника (плоская строка)
		/// </summary>
		[JsonProperty("адресДолжника")]
		public string DebtorAddress { get; set; }
	}
}
