using Newtonsoft.Json;

namespace OBVEVO.Domain.PassportDocument
{
	/// <summary>
	/// Информация о подразделении органов внутренних дел
	/// </summary>
	public class SubdivisionInfo
	{
		/// <summary>
		/// Идентификатор в ФМС
		/// </summary>
		[JsonProperty ("id")]
		public string Id { get; set; }

		/// <summary>
		/// Наименование подразделения
		/// </summary>
		[JsonProperty ("name")]
		public string Name { get; set; }

		/// <summary>
		/// Код подразделения
		/// </summary>
		[JsonProperty ("code")]
		public string Code { get; set; }
	}
}
