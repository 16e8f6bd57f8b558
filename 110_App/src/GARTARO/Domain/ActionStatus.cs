/*
 * Records for a ManProcID and ActionID whether the action is done and its planned date.
 */
using System;

namespace GARTARO.Domain
{
    public class ActionStatus
    {
        public Guid ManProcID { get; set; }
        public Guid ActionID { get; set; }
        public bool IsDone { get; set; }
        public DateTime PlannedDate { get; set; }
    }
}
