using Newtonsoft.Json;
using OBVEVO.Domain.Bank;
using OBVEVO.Domain.Declension;

namespace OBVEVO.Domain.Debtor.ReceivingPayments
{
    /// <summary>
    /// String fields start empty and nested objects start as new instances, so a fresh receiver
    /// serializes without nulls unless values are set to null.
    /// </summary>
    public class PaymentReceiver
    {
        /// <summary>
        /// Идентификатор получателя.
        /// </summary>
        [JsonProperty("receiverId")]
        public string Id { get; set; }

        /// <summary>
        /// Наименование получателя.
        /// </summary>
        [JsonProperty("receiverName")]
        public string Name { get; set; } = string.Empty;

        /// <summary>
        /// Склонение наименования получателя.
        /// </summary>
        [JsonProperty("nameDeclension")]
        public Declension<string> NameDeclension { get; set; } = new Declension<string>();

        /// <summary>
        /// БИК получателя.
        /// </summary>
        [JsonProperty("bik")]
        public string BIK { get; set; } = string.Empty;

        /// <summary>
        /// Расчетный счет.
        /// </summary>
        [JsonProperty("account")]
        public string AccountNumber { get; set; } = string.Empty;

        /// <summary>
        /// Основной банк.
        /// </summary>
        [JsonProperty("mainBank")]
        public BankInfo MainBank { get; set; } = new BankInfo();

        /// <summary>
        /// Филиал/Структруное подразделение банка.
        /// </summary>
        [JsonProperty("branchBank")]
        public BankInfo BranchBank { get; set; } = new BankInfo();

        /// <summary>
        /// ИНН.
        /// </summary>
        [JsonProperty("inn")]
        public string INN { get; set; } = string.Empty;

        /// <summary>
        /// ОГРН.
        /// </summary>
        [JsonProperty("ogrn")]
        public string OGRN { get; set; } = string.Empty;

        /// <summary>
        /// Адрес получателя.
        /// </summary>
        [JsonProperty("address")]
        public string Address { get; set; } = string.Empty;

        /// <summary>
        /// Возвращает объект с реквизитами получателя.
        /// </summary>
        /// <returns>Объект с реквизитами получателя.</returns>
        public PaymentReceiver GetReceiverRequisites() => new PaymentReceiver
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
