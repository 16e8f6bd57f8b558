/*
 * Static checks used by the sorted validation collection: bank resolved, account number length,
 * known status, close date, and duplicates against existing accounts. Extension methods build the
 * invalid-accounts dialog from the collection's buckets and, when the user confirms with OK, copy
 * the chosen banks back onto the accounts. Two more extensions rewrite statuses for flagged
 * accounts and keep the original text in Notes.
 */
using System;
using System.Linq;
using GARTARO.Data.CS.Debtor.Model;
using GARTARO.Data.CS.Debtor.Model.Serialization;
using GARTARO.Data.CS.ImportBankAccount.Forms;
using GARTARO.Data.CS.ImportBankAccount.Model.Serialization;
using OBVEVO.Data;

namespace GARTARO.Data.CS.ImportBankAccount.Validation
{
    public static class DebtorAccountValidationHelper
    {
        /// <summary>
        /// Index 1 (closed) and index 3 (liquidated bank) are used by ValidateCloseDate. Input is
        /// lowercased before it is compared with these entries.
        /// </summary>
        private static readonly string[] AccountStatuses = new[] { "открыт", "закрыт", "заблокирован", "в ликвидированном банке" };

        /// <summary>
        /// A bank counts as found only once it has a stored contact id, not just a name.
        /// </summary>
        public static bool ValidateBank(DebtorAccount model)
        {
            return !string.IsNullOrEmpty(model.MainBank?.ContactId);
        }

        /// <summary>
        /// A close date is required only for closed or liquidated-bank statuses. A closed account
        /// with an empty date fails, while an open account passes whatever its date is.
        /// </summary>
        public static bool ValidateCloseDate(DebtorAccount model)
        {
            if (AccountStatuses[1] != model.BankAccountStatus.ToLower() && AccountStatuses[3] != model.BankAccountStatus.ToLower())
            {
                return true;
            }

            if (string.IsNullOrEmpty(model.BankAccountDateClose))
            {
                return false;
            }

            return IsValidDate(model.BankAccountDateClose);
        }

        public static bool ValidateStatus(string status)
        {
            return !string.IsNullOrEmpty(status) && AccountStatuses.Contains(status.ToLower());
        }

        /// <summary>
        /// Only the length is checked, up to 20 characters. The characters themselves are not
        /// checked.
        /// </summary>
        public static bool ValidateAccountNumber(string accountNumber)
        {
            return !string.IsNullOrEmpty(accountNumber) && accountNumber.Length <= 20;
        }

        /// <summary>
        /// Matching is exact string equality. A match also stores the existing row id on the model.
        /// </summary>
        public static bool CheckNotExistAccountNumber(DebtorAccount model, DeptorAccountDS debtorAccountDS)
        {
            var record = debtorAccountDS.DeptorAccount.FirstOrDefault(row => row.account == model.BankAccountNumber);
            if (record != null)
            {
                model.DebtorBankAccountId = record.deptor_account_id.ToString();
                return false;
            }

            return true;
        }

        /// <summary>
        /// Requires a two-digit day and month and a four-digit year separated by dots. Single-digit
        /// parts or dashes fail. The null provider means the current culture.
        /// </summary>
        private static bool IsValidDate(string dateText)
        {
            DateTime result;
            return DateTime.TryParseExact(dateText, "dd.MM.yyyy", null, System.Globalization.DateTimeStyles.None, out result);
        }

        /// <summary>
        /// Both overloads return true only when the dialog closes with OK, and only then are the
        /// bank choices applied.
        /// </summary>
        public static bool ShowInvalidAccountDataForm(this DebtorAccountSortedByValidationCollection validationCollection, System.Windows.Forms.IWin32Window owner)
        {
            var form = new InvalidAccountsDataForm(CreateInvalidateAccountsData(validationCollection));
            if (form.ShowDialog(owner) == System.Windows.Forms.DialogResult.OK)
            {
                ApplyFormInfo(validationCollection, form.FormInfo);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Same flow, but the form also receives the licence, support date, bridge, dataset and ids
        /// passed in.
        /// </summary>
        public static bool ShowInvalidAccountDataForm(this DebtorAccountSortedByValidationCollection validationCollection, string licenseId, DateTime maxSupportDate, IDebtorAccountBridge debtorAccountBridge, DeptorAccountDS deptorAccountDS, Guid manProcId, Guid debtorId, Guid userId, System.Windows.Forms.IWin32Window owner)
        {
            var form = new InvalidAccountsDataForm(CreateInvalidateAccountsData(validationCollection), licenseId, maxSupportDate, debtorAccountBridge, deptorAccountDS, manProcId, debtorId, userId);
            if (form.ShowDialog(owner) == System.Windows.Forms.DialogResult.OK)
            {
                ApplyFormInfo(validationCollection, form.FormInfo);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Only accounts already flagged CloseDateIsMissing with the liquidated status are changed.
        /// Notes is overwritten with the old status, and the status becomes closed.
        /// </summary>
        public static void PrepareLiquidatedBankStatuses(this DebtorAccountSortedByValidationCollection validationCollection)
        {
            var debtorAccounts = validationCollection[ValidationStatus.CloseDateIsMissing].Where(g => g.BankAccountStatus.ToLower() == "в ликвидированном банке");
            foreach (var account in debtorAccounts)
            {
                account.Notes = account.BankAccountStatus;
                account.BankAccountStatus = "Закрыт";
            }
        }

        /// <summary>
        /// Every account flagged StatusNotKnown becomes open, and its unrecognized text moves to
        /// Notes.
        /// </summary>
        public static void PrepareUnknownStatuses(this DebtorAccountSortedByValidationCollection validationCollection)
        {
            var debtorAccounts = validationCollection[ValidationStatus.StatusNotKnown];
            foreach (var account in debtorAccounts)
            {
                account.Notes = account.BankAccountStatus;
                account.BankAccountStatus = "Открыт";
            }
        }

        private static InvalidateAccountsData CreateInvalidateAccountsData(this DebtorAccountSortedByValidationCollection validationCollection)
        {
            return new InvalidateAccountsData
            {
                NotFoundBanks = validationCollection[ValidationStatus.BankNotFound].GroupBy(g => g.MainBank?.Name)
                .Select(g => new NotFoundBankNameInfo
                {
                    LineNumber = string.Join(", ", g.Select(k => k.LineNumber.ToString())),
                    ImportBankName = g.Key,
                    AccountInfo = g.FirstOrDefault()
                }).ToArray(),
                AccountsWithMissingCloseDate = validationCollection[ValidationStatus.CloseDateIsMissing].ToArray(),
                AddedEarlyAccounts = validationCollection[ValidationStatus.AccountAddedEarly].ToArray(),
                SuccessCount = validationCollection[ValidationStatus.Valid].Count()
            };
        }

        private static void ApplyFormInfo(this DebtorAccountSortedByValidationCollection validationCollection, InvalidateAccountsData model)
        {
            // Throws if two dialog rows have the same bank name. Grouping by MainBank.Name
            // normally keeps the names unique; an account without a bank keeps its state.
            var bankInformation = model.NotFoundBanks.Where(g => g.ImportBankName != null).ToDictionary(g => g.ImportBankName, g => g.AccountInfo);
            // The bank and branch picked for a name's sample account are copied to every account
            // with that name.
            foreach (var modelsByBank in validationCollection[ValidationStatus.BankNotFound].GroupBy(g => g.MainBank?.Name))
            {
                if (modelsByBank.Key != null && bankInformation.ContainsKey(modelsByBank.Key))
                {
                    var mainBank = bankInformation[modelsByBank.Key].MainBank;
                    var branchBank = bankInformation[modelsByBank.Key].BranchBank;
                    foreach (var debtorAccount in modelsByBank)
                    {
                        debtorAccount.MainBank = mainBank;
                        debtorAccount.BranchBank = branchBank;
                    }
                }
            }
        }
    }
}
