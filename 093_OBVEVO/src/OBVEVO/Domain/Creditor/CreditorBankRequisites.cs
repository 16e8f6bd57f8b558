/*
 * Holds five text values describing a bank account for Newtonsoft.Json. Each property reads and
 * writes its private field directly with no checks, so any value, including null, is kept as
 * given.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Creditor
{
    public class CreditorBankRequisites
    {
        /// <summary>
        /// Identification Code of Banking.
        /// </summary>
        private string bik;
        private string correspondentAccount;
        private string bankName;
        private string branchName;
        private string currentAccount;

        /// <summary>
        /// The JsonProperty name sets the key, not the property name: BIK is read and written as
        /// lowercase "bik", so renaming the property leaves the JSON unchanged.
        /// </summary>
        [JsonProperty("bik")]
        public string BIK
        {
            get { return this.bik; }
            set { this.bik = value; }
        }

        [JsonProperty("correspondentAccount")]
        public string CorrespondentAccount
        {
            get { return this.correspondentAccount; }
            set { this.correspondentAccount = value; }
        }

        [JsonProperty("bankName")]
        public string BankName
        {
            get { return this.bankName; }
            set { this.bankName = value; }
        }

        [JsonProperty("branchName")]
        public string BranchName
        {
            get { return this.branchName; }
            set { this.branchName = value; }
        }

        [JsonProperty("currentAccount")]
        public string CurrentAccount
        {
            get { return this.currentAccount; }
            set { this.currentAccount = value; }
        }
    }
}
