/*
 * Plain record with no column mapping; the reassigned and previous ids may be null, unlike
 * AssignmentId and ClaimId.
 */
using System;


namespace DataAccess2
{
    class ClaimAssignment
    {
        public System.Guid AssignmentId { get; set; }
public System.Guid ClaimId { get; set; }
public System.Nullable<System.Guid> ReassignedToId { get; set; }
public System.Nullable<System.Guid> PreviousAssignmentId { get; set; }
    }
}
