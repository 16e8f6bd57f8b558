/*
 * Builds the JSON payload for a view listing a debtor's bank accounts, plus flags for showing or
 * enabling buttons. Each summary row holds text labels instead of raw codes. SetAccountPurpose
 * turns a numeric purpose id into one of the purpose labels, and SetAccountStatus turns two flags
 * into a status label. Newtonsoft.Json then writes each property under the camelCase name given in
 * its JsonProperty attribute.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace AccountActions
{
    class DebtorAccountsView
    {
        internal class DebtorAccountSummary
        {
            /// <summary>
            /// Status labels written by SetAccountStatus. They are public so other code can compare
            /// a row's AccountStatus against them.
            /// </summary>
            public const string AccountOpen = "Открыт";
            public const string AccountClosed = "Закрыт";
            public const string AccountBlocked = "Заблокирован";
            /// <summary>
            /// Purpose labels written by SetAccountPurpose. PurposeUnassigned is the fallback and
            /// has no id of its own.
            /// </summary>
            public const string PurposeMain = "Основной";
            public const string PurposeDeposits = "Задатки";
            public const string PurposeCollateral = "Залоговый";
            public const string PurposeUnassigned = "Без назначения";
            public const string PurposeRemuneration = "Вознаграждение АУ";
            public const string PurposeUtk = "УТК";
            public const string PurposeSeized = "Изъятое жильё";

            [JsonProperty("debtorAccountId")]
            public string DebtorAccountId { get; set; }
            [JsonProperty("bankName")]
            public string BankName { get; set; }
            [JsonProperty("bankAccount")]
            public string BankAccount { get; set; }
            [JsonProperty("accountPurpose")]
            public string AccountPurpose { get; set; }
            [JsonProperty("accountStatus")]
            public string AccountStatus { get; set; }

            /// <summary>
            /// Only ids 1 to 6 get a specific label. For example, 4 gives PurposeRemuneration,
            /// while 0, 7 or a negative id all give PurposeUnassigned.
            /// </summary>
            public void SetAccountPurpose(long accountPurposeId)
            {
                switch (accountPurposeId)
                {
                    case 1:
                        AccountPurpose = PurposeMain;
                        break;

                    case 2:
                        AccountPurpose = PurposeDeposits;
                        break;

                    case 3:
                        AccountPurpose = PurposeCollateral;
                        break;

                    case 4:
                        AccountPurpose = PurposeRemuneration;
                        break;

                    case 5:
                        AccountPurpose = PurposeUtk;
                        break;

                    case 6:
                        AccountPurpose = PurposeSeized;
                        break;

                    default:
                        AccountPurpose = PurposeUnassigned;
                        break;
                }

            }

            /// <summary>
            /// Closed wins over blocked, so (true, true) gives AccountClosed. Only (false, false)
            /// gives AccountOpen.
            /// </summary>
            public void SetAccountStatus(bool isClosed, bool isBlocked)
            {
                if (isClosed)
                {
                    this.AccountStatus = AccountClosed;
                    return;
                }

                if (isBlocked)
                {
                    this.AccountStatus = AccountBlocked;
                    return;
                }

                this.AccountStatus = AccountOpen;
            }
        }

        /// <summary>
        /// Stays null unless a caller sets it, and is then written as JSON null rather than an
        /// empty array.
        /// </summary>
        [JsonProperty("debtorAccounts")]
        public IEnumerable<DebtorAccountSummary> DebtorAccounts { get; set; }
        [JsonProperty("isShowDebtorCardsButton")]
        public bool IsShowDebtorCardsButton { get; set; }
        [JsonProperty("isShowPrintDocumentButton")]
        public bool IsShowPrintDocumentButton { get; set; }
        [JsonProperty("isImportButtonEnabled")]
        public bool IsImportButtonEnabled { get; set; }
    }
}
