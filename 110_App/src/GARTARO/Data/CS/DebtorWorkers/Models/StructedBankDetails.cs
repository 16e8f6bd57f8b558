/*
 * Holds bank account details for entry, with the account number typed twice, and reports per-field
 * messages through IDataErrorInfo. It starts marked as loaded.
 */
using System.ComponentModel;
using App.Data5;
using App.Resources;

namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public class StructedBankDetails : ModelBase, IDataErrorInfo
    {


        public StructedBankDetails()
        {
            this.IsLoaded(true);
        }
        public string this[string columnName]
        {
            get
            {
                // Only two column names, both from StringTable, are checked; any other column gets
                // null, which IDataErrorInfo consumers treat as no error.
                if (columnName != StringTable.EJI() && columnName != StringTable.EJi())
                {
                    return null;
                }
                // A message comes back only when both numbers are equal by ordinal comparison and
                // neither is null, empty or whitespace; for example "1234" and "1234" reach the
                // message, while "1234" and "1235", or two blanks, return null.
                if (!(this.ConfirmAccountNumber() == this.AccountNumber()) || string.IsNullOrWhiteSpace(this.ConfirmAccountNumber()) || string.IsNullOrWhiteSpace(this.AccountNumber()))
                {
                    return null;
                }
                return StringTable.EJJ();
            }
        }

        /// <summary>
        /// Hides ModelBase.IsLoaded() and returns the account holder; through a ModelBase reference
        /// the bool loaded flag is returned instead.
        /// </summary>
        public new string IsLoaded()
        {
            return this.accountHolder;
        }
        public void AccountHolder(string value)
        {
            this.accountHolder = value;
        }
        public string BankName()
        {
            return this.bankName;
        }
        public void BankName(string value)
        {
            this.bankName = value;
        }
        public string BranchName()
        {
            return this.branchName;
        }
        public void BranchName(string value)
        {
            this.branchName = value;
        }
        public string SortCode()
        {
            return this.sortCode;
        }
        public void SortCode(string value)
        {
            this.sortCode = value;
        }
        public string AccountNumber()
        {
            return this.accountNumber;
        }
        public void AccountNumber(string value)
        {
            this.accountNumber = value;
        }
        public string ConfirmAccountNumber()
        {
            return this.confirmAccountNumber;
        }
        public void ConfirmAccountNumber(string value)
        {
            this.confirmAccountNumber = value;
        }

        public string Error
        {
            get
            {
                // No object-level error is ever reported.
                return string.Empty;
            }
        }

        private string accountHolder;

        private string bankName;

        private string branchName;

        private string sortCode;

        private string accountNumber;

        private string confirmAccountNumber;
    }
}
