/*
 * Unmapped record; ParentLinkId is required while ClosingLinkId may be null.
 */
using System;


namespace DataAccess2
{
    class ClaimManagerLink
    {
        public System.Guid LinkId { get; set; }
public System.Guid ParentLinkId { get; set; }
public System.Nullable<System.Guid> ClosingLinkId { get; set; }
    }
}
