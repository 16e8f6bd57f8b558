/*
 * One account transaction: Id and AccountId are always set, while merge, author, debtor debt,
 * claim, sale item and sale debtor debt links are optional; HasPinnedFile flags an attached file.
 */
using System;

namespace GARTARO.MoveProcedure.Models {
  internal class AccountTransactionInfo {
    public System.Guid Id { get; set; }
    public System.Guid AccountId { get; set; }
    public System.Nullable<System.Guid> MergeId { get; set; }
    public System.Nullable<System.Guid> AuthorId { get; set; }
    public System.Nullable<System.Guid> DebtorDebtId { get; set; }
    public System.Nullable<System.Guid> ClaimId { get; set; }
    public System.Nullable<System.Guid> SaleItemId { get; set; }
    public System.Nullable<System.Guid> SaleDebtorDebtId { get; set; }
    public bool HasPinnedFile { get; set; }
  }
}
