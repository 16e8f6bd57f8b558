using Newtonsoft.Json;
using OBVEVO.Domain.PassportDocument;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Информация о ребенке
	/// </summary>
	public class ChildInfo : RelativeInfo
	{
		/// <summary>
		/// Сведения о свидетельстве рождении (касательно этого ребенка)
		/// </summary>
		[JsonProperty ("certificate")]
		public CertificateInfo CertificateInfo { get; set; }

		/// <summary>
		/// Основание запроса
		/// </summary>
		[JsonProperty ("requestFoundation")]
		public FoundationInfo RequestFoundationInfo { get; set; }
	}
}
