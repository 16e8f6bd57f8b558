/*
 * Holds the data for one row of an account summary: its id, type, dates, text labels, and optional
 * links to a debtor account, a claim and a debt.
 */
using System;

namespace GARTARO.Domain
{
    public class AccountSummaryTransaction
    {
        public Guid TransactionID { get; set; }
        public AccountTransactionType TransactionType { get; set; }
        public DateTime TransactionDate { get; set; }
        public DateTime DateCreated { get; set; }
        /// <summary>
        /// Each amount column is nullable, so a row can leave a column empty instead of reporting
        /// zero.
        /// </summary>
        public decimal? DebtorAmount { get; set; }
        public decimal? ManagerAmount { get; set; }
        public decimal? CashAmount { get; set; }
        public decimal? PledgeAmount { get; set; }
        public decimal? DepositAmount { get; set; }
        public string Category { get; set; }
        public string SubCategory { get; set; }
        public string Notes { get; set; }
        public Guid? DebtorAccountId { get; set; }

        /// <summary>
        /// Идентификатор связанного платежа
        /// </summary>
        public Guid? MergeID
        {
            get;set;
        }

        public string PaymentBasing { get; set; }
        public Guid? CurrentClaimID { get; set; }
        public Guid? DeptorsDebtID { get; set; }
        public string Payer { get; set; }
    }
}
