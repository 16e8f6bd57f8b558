using Newtonsoft.Json;
using OBVEVO.Domain.CustomManager;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Параметры Преамбулы
	/// </summary>
	public class PreambleParams
	{
		/// <summary>
		/// Должник
		/// </summary>
		[JsonProperty ("debtor")]
		public DebtorInfo Debtor { get; set; }

		/// <summary>
		/// Управляющий
		/// </summary>
		[JsonProperty ("manager")]
		public ManagerInfo Manager { get; set; }

		/// <summary>
		/// Процедура управляющего
		/// </summary>
		[JsonProperty ("managerProcedure")]
		public ManagerProcedureInfo ManagerProcedure { get; set; }

		/// <summary>
		/// Дата формирования документа
		/// </summary>
		[JsonProperty ("nowDate")]
		public string NowDate { get; set; }

		/// <summary>
		/// Опция отключающая присутствие адреса в Шапке и реквизитов в Заключении
		/// </summary>
		[JsonProperty ("isEmptyHeader")]
		public bool IsEmptyHeader { get; set; }

		/// <summary>
		/// Номер исходящего письма
		/// </summary>
		[JsonProperty ("mailOutNumber")]
		public string MailOutNumber { get; set; }
	}
}
