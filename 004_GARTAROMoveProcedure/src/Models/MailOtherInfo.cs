/*
 * Other mail document of a procedure: optional author, pinned-file flag and an integer document
 * type.
 */
using System;

namespace GARTARO.MoveProcedure.Models {
  internal class MailOtherInfo {
    public System.Guid Id { get; set; }

    public System.Guid ManProcId { get; set; }

    public System.Nullable<System.Guid> AuthorId { get; set; }

    public bool HasPinnedFile { get; set; }

    public int DocumentType { get; set; }
  }
}
