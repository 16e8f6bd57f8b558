using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest
{
    /// <summary>
    /// Реквизиты счета
    /// </summary>
    public class AccountRequisitesInfo
    {
        /// <summary>
        /// Кредитная организация
        /// </summary>
        [JsonProperty("bankInfo")]
        public BankOrganizationInfo BankInfo { get; set; } = new BankOrganizationInfo();

        /// <summary>
        /// [p_num_schet] Номер счета
        /// </summary>
        [JsonProperty("accountNumber")]
        public string AccountNumber { get; set; }

        /// <summary>
        /// [p_cor_schet] Корреспондентский счет
        /// </summary>
        [JsonProperty("correspondAccount")]
        public string CorrespondAccount { get; set; }

        /// <summary>
        /// [p_name_poluçat] Получатель
        /// </summary>
        [JsonProperty("receiverName")]
        public string ReceiverName { get; set; }

        /// <summary>
        /// [p_inn_poluçat] ИНН получателя
        /// </summary>
        [JsonProperty("inn")]
        public string INN { get; set; }
    }
}
