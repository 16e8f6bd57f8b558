using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.ReceivingPayments
{
    /// <summary>
    /// Receiver data as shown on the payments tab, with a flag for whether the requisites were
    /// provided and the transfer kind.
    /// </summary>
    public class PaymentReceiverTabInfo : PaymentReceiver
    {
        /// <summary>
        /// Флг, означающий предоставлены ли реквизиты, или нет
        /// </summary>
        [JsonProperty("isReceive")]
        public bool IsReceive { get; set; }

        /// <summary>
        /// Тип перевода
        /// </summary>
        [JsonProperty("transferKind")]
        public TransferKindEnum TransferKind { get; set; }

        [JsonProperty("accountGroup")]
        public int AccountGroup { get; set; }
    }
}
