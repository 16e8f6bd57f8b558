using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Реквизиты счета должника
	/// </summary>
	public class AccountRequisitesInfo
	{
		/// <summary>
		/// Номер счета
		/// </summary>
		[JsonProperty ("accountNumber")]
		public string AccountNumber { get; set; }

		/// <summary>
		/// Номер корреспондентского счета
		/// </summary>
		[JsonProperty ("correspondAccount")]
		public string CorrespondAccount { get; set; }

		/// <summary>
		/// Получатель платежа (краткое наименование)
		/// </summary>
		[JsonProperty ("receiverName")]
		public string ReceiverName { get; set; }

		/// <summary>
		/// Получатели платежа ИНН
		/// </summary>
		[JsonProperty ("inn")]
		public string INN { get; set; }

		/// <summary>
		/// Банк получателя
		/// </summary>
		[JsonProperty ("bankInfo")]
		public BankOrganizationInfo BankInfo { get; set; } = new BankOrganizationInfo ();
	}
}
