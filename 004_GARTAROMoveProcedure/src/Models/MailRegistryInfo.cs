/*
 * Mail registry entry of a procedure, optionally linked to a transaction and an author.
 */
using System;

namespace GARTARO.MoveProcedure.Models {
  internal class MailRegistryInfo {
    public System.Guid Id { get; set; }
    public System.Guid ManProcId { get; set; }
    public System.Nullable<System.Guid> TransactionId { get; set; }
    public System.Nullable<System.Guid> AuthorId { get; set; }
  }
}
