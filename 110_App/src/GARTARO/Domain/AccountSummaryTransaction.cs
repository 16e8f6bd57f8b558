/*
 * Describes one row of an account summary: its type and dates, separate amounts for debtor,
 * manager, cash, pledge and deposit columns, category texts and links to related records. Each
 * amount is nullable so a missing figure stays distinct from zero.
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
      public decimal? DebtorAmount { get; set; }
      public decimal? ManagerAmount { get; set; }
      public decimal? CashAmount { get; set; }
      public decimal? PledgeAmount { get; set; }
      public decimal? DepositAmount { get; set; }
      public string Category { get; set; }
      public string SubCategory { get; set; }
      public string Notes { get; set; }
      public Guid? DebtorAccountId { get; set; }
      public Guid? MergeID { get; set; }
      public string PaymentBasing { get; set; }
      public Guid? CurrentClaimID { get; set; }
      public Guid? DeptorsDebtID { get; set; }
      public string Payer { get; set; }
  }
}
