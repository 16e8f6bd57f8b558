/*
 * Describes a payment receiver's name, declensions, bank requisites and identifiers. Every field
 * except Id starts non-null, with strings empty and nested objects as new instances.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Bank;
using OBVEVO.Domain.Declension;

namespace OBVEVO.Domain.Debtor.ReceivingPayments
{
    public class PaymentReceiver
    {
        [JsonProperty("receiverId")]
        public string Id { get; set; }

        [JsonProperty("receiverName")]
        public string Name { get; set; } = string.Empty;

        /// <summary>
        /// Склонения получателя платежа
        /// </summary>
        [JsonProperty("nameDeclension")]
        public Declension<string> NameDeclension { get; set; } = new Declension<string>();

        [JsonProperty("bik")]
        public string BIK { get; set; } = string.Empty;

        [JsonProperty("account")]
        public string AccountNumber { get; set; } = string.Empty;

        [JsonProperty("mainBank")]
        public BankInfo MainBank { get; set; } = new BankInfo();

        [JsonProperty("branchBank")]
        public BankInfo BranchBank { get; set; } = new BankInfo();

        [JsonProperty("inn")]
        public string INN { get; set; } = string.Empty;

        [JsonProperty("ogrn")]
        public string OGRN { get; set; } = string.Empty;

        [JsonProperty("address")]
        public string Address { get; set; } = string.Empty;

        /// <summary>
        /// Builds a new PaymentReceiver from the requisite fields only. NameDeclension is not
        /// carried over and gets a fresh default. Called on a PaymentReceiverTabInfo, it returns a
        /// plain PaymentReceiver without IsReceive, TransferKind or AccountGroup. MainBank and
        /// BranchBank are assigned directly rather than rebuilt.
        /// </summary>
        public PaymentReceiver GetReceiverRequisites()
        {
            return new PaymentReceiver
            {
                Id = Id,
                Name = Name,
                BIK = BIK,
                AccountNumber = AccountNumber,
                MainBank = MainBank,
                BranchBank = BranchBank,
                INN = INN,
                OGRN = OGRN,
                Address = Address
            };
        }
    }
}
