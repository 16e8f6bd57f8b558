using Newtonsoft.Json;
using System.Collections.Generic;

namespace AccountActions
{
    /// <summary>
    /// What the debtor accounts tab gives its page after an account was added or edited: the accounts' rows and the
    /// account to select.
    /// </summary>
    class DebtorAccountsResponse
    {
        [JsonProperty("newDebtorAccountId")]
        public string NewDebtorAccountId { get; set; }

        [JsonProperty("debtorAccounts")]
        public IEnumerable<DebtorAccountsView.DebtorAccountSummary> DebtorAccounts { get; set; }
    }
}
