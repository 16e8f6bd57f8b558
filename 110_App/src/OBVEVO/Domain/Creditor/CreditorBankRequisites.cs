using Newtonsoft.Json;

namespace OBVEVO.Domain.Creditor
{
    /// <summary>
    /// All the details are plain strings with no length or checksum checks here.
    /// </summary>
    public class CreditorBankRequisites
    {
        /// <summary>
        /// БИК 
        /// </summary>
        [JsonProperty("bik")]
        public string BIK { get; set; }

        /// <summary>
        /// Номер корреспондентского счета 
        /// </summary>
        [JsonProperty("correspondentAccount")]
        public string CorrespondentAccount { get; set; }

        /// <summary>
        /// Наименование банка (филиала) 
        /// </summary>
        [JsonProperty("bankName")]
        public string BankName { get; set; }

        /// <summary>
        /// Наименование филиала банка
        /// </summary>
        [JsonProperty("branchName")]
        public string BranchName { get; set; }

        /// <summary>
        /// Номер банковского счета
        /// </summary>
        [JsonProperty("currentAccount")]
        public string CurrentAccount { get; set; }
    }
}
