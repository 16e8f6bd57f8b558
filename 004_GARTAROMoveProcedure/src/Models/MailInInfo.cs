/*
 * Incoming mail item of a procedure, with optional reply, claim and author links and a pinned-file
 * flag.
 */
using System;

namespace GARTARO.MoveProcedure.Models {
  internal class MailInInfo {
    public System.Guid Id { get; set; }
    public System.Guid ManProcId { get; set; }
    public System.Nullable<System.Guid> ReplyId { get; set; }
    public System.Nullable<System.Guid> ClaimId { get; set; }
    public System.Nullable<System.Guid> AuthorId { get; set; }
    public bool HasPinnedFile { get; set; }
  }
}
