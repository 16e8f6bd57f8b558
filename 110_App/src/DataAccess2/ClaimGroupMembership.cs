/*
 * Unmapped record whose group id and previous membership id are nullable, so either may be absent.
 */
using System;


namespace DataAccess2
{
    class ClaimGroupMembership
    {
        public System.Guid MembershipId { get; set; }
public System.Nullable<System.Guid> GroupId { get; set; }
public System.Nullable<System.Guid> PreviousMembershipId { get; set; }
    }
}
