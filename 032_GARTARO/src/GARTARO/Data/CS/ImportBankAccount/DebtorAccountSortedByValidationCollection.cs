/*
 * Sorts imported accounts into buckets keyed by ValidationStatus flags, which Validate computes
 * for each account. The debtor's existing account dataset is used to detect accounts that were
 * imported before. Flags can combine, so a single account may carry several problems at once.
 */
using System.Collections.Generic;
using System.Linq;
using GARTARO.Data.CS.ImportBankAccount.Base;
using GARTARO.Data.CS.ImportBankAccount.Model.Serialization;
using GARTARO.Data.CS.ImportBankAccount.Validation;
using OBVEVO.Data;

namespace GARTARO.Data.CS.ImportBankAccount
{
    public class DebtorAccountSortedByValidationCollection : BaseSortedValidatableCollection<ImportedDebtorAccount, ValidationStatus>
    {
        private readonly DeptorAccountDS _debtorAccountDS;
        public DebtorAccountSortedByValidationCollection(DeptorAccountDS debtorAccountDS)
        {
            this._debtorAccountDS = debtorAccountDS;
        }

        public DebtorAccountSortedByValidationCollection(DeptorAccountDS debtorAccountDS, IEnumerable<ImportedDebtorAccount> accounts)
            : this(debtorAccountDS)
        {
            AddRange(accounts);
        }

        /// <summary>
        /// StatusNotKnown and CloseDateIsMissing are not counted as invalid here. The Prepare
        /// helpers rewrite those accounts instead.
        /// </summary>
        public override bool HasInvalidData => this[ValidationStatus.BankNotFound | ValidationStatus.AccountAddedEarly | ValidationStatus.AccountNumberNotValid].Any();

        /// <summary>
        /// A duplicate account returns AccountAddedEarly alone and skips every later check.
        /// Otherwise problems are ORed together: an over-long number with an unknown status gives
        /// AccountNumberNotValid | StatusNotKnown. Valid is used only when no other flag is set.
        /// </summary>
        public override ValidationStatus Validate(ImportedDebtorAccount model)
        {
            var valid = ValidationStatus.None;
            if (DebtorAccountValidationHelper.ValidateAccountNumber(model.BankAccountNumber))
            {
                // Besides returning the result, the check copies the existing row's id onto the
                // model.
                if (!DebtorAccountValidationHelper.CheckNotExistAccountNumber(model, _debtorAccountDS))
                {
                    return ValidationStatus.AccountAddedEarly;
                }
            }
            else
            {
                valid |= ValidationStatus.AccountNumberNotValid;
            }

            // Once any account with this bank name is in the BankNotFound bucket, later accounts
            // with the same name join it. This keeps them in one dialog row.
            if (_sortedModels[ValidationStatus.BankNotFound].Any(g => g.MainBank.Name == model.MainBank.Name) || !DebtorAccountValidationHelper.ValidateBank(model))
            {
                valid |= ValidationStatus.BankNotFound;
            }

            if (!DebtorAccountValidationHelper.ValidateStatus(model.BankAccountStatus))
            {
                valid |= ValidationStatus.StatusNotKnown;
            }

            if (valid == ValidationStatus.None)
            {
                valid = ValidationStatus.Valid;
            }

            // A missing close date only marks the account, so it is still imported, and one in a
            // liquidated bank is recorded as closed by PrepareLiquidatedBankStatuses.
            if (!DebtorAccountValidationHelper.ValidateCloseDate(model))
            {
                valid |= ValidationStatus.CloseDateIsMissing;
            }

            return valid;
        }
    }
}
