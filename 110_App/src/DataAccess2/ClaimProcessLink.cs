/*
 * Unmapped record carrying required parent and root process ids, with optional previous and next
 * link ids.
 */
using System;


namespace DataAccess2
{
    class ClaimProcessLink
    {
        public System.Guid ProcessId { get; set; }
public System.Guid ParentProcessId { get; set; }
public System.Guid RootProcessId { get; set; }
public System.Nullable<System.Guid> PreviousLinkId { get; set; }
public System.Nullable<System.Guid> NextLinkId { get; set; }
    }
}
