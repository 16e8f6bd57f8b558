using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.ReceivingPayments
{
    /// <summary>
    /// Adds direction, transfer kind and account group to the receiver fields; the inherited JSON
    /// keys stay unchanged.
    /// </summary>
    public class PaymentReceiverTabInfo : PaymentReceiver
    {
        /// <summary>
        /// Да - поступление, нет - перечисление.
        /// </summary>
        [JsonProperty("isReceive")]
        public bool IsReceive { get; set; }

        /// <summary>
        /// Вид перевода.
        /// </summary>
        [JsonProperty("transferKind")]
        public TransferKindEnum TransferKind { get; set; }

        /// <summary>
        /// Группа счета.
        /// </summary>
        [JsonProperty("accountGroup")]
        public int AccountGroup { get; set; }
    }
}
