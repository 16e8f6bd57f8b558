/*
 * Outgoing mail item of a procedure, with optional reply, transaction, author and mail registry
 * links, plus a flag for a pinned file.
 */
using System;

namespace GARTARO.MoveProcedure.Models {
  internal class MailOutInfo {
    public System.Guid Id { get; set; }
    public System.Guid ManProcId { get; set; }
    public System.Nullable<System.Guid> ReplyId { get; set; }
    public System.Nullable<System.Guid> TransactionId { get; set; }
    public System.Nullable<System.Guid> AuthorId { get; set; }
    public System.Nullable<System.Guid> MailRegistryId { get; set; }
    public bool HasPinnedFile { get; set; }
  }
}
