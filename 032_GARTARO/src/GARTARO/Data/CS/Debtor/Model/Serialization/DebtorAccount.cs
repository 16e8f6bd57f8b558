/*
 * Holds one debtor bank account as read from or written to JSON. Dates, type, purpose and status
 * are plain strings. The main bank and branch details are nested as BankInfo objects. The class
 * only carries data, so IsBankAccountClosed and BankAccountStatus can disagree unless the code
 * that fills them keeps them in step.
 */
using Newtonsoft.Json;
using OBVEVO.Domain;

namespace GARTARO.Data.CS.Debtor.Model.Serialization
{
    public class DebtorAccount
    {
        /// <summary>
        /// These are the same strings as the status labels in DebtorAccountSummary.
        /// </summary>
        public const string STATUS_CLOSED = "Закрыт";
        public const string STATUS_BLOCKED = "Заблокирован";
        public const string STATUS_OPEN = "Открыт";

        [JsonProperty("debtorBankAccountId")]
        public string DebtorBankAccountId { get; set; }
        [JsonProperty("bankAccountNumber")]
        public string BankAccountNumber { get; set; }
        [JsonProperty("bankAccountType")]
        public string BankAccountType { get; set; }
        /// <summary>
        /// Dates are kept as strings, so deserialization does no date parsing or format checking.
        /// </summary>
        [JsonProperty("bankAccountDateOpen")]
        public string BankAccountDateOpen { get; set; }
        [JsonProperty("bankAccountDateClose")]
        public string BankAccountDateClose { get; set; }
        [JsonProperty("isBankAccountClosed")]
        public bool IsBankAccountClosed { get; set; }
        [JsonProperty("bankAccountPurpose")]
        public string BankAccountPurpose { get; set; }
        [JsonProperty("bankAccountStatus")]
        public string BankAccountStatus { get; set; }
        [JsonProperty("notes")]
        public string Notes { get; set; }
        [JsonProperty("mainBank")]
        public OBVEVO.Domain.Bank.BankInfo MainBank { get; set; }
        [JsonProperty("branchBank")]
        public OBVEVO.Domain.Bank.BankInfo BranchBank { get; set; }
    }
}
