/*
 * Describes one task under a ManProcId with its resolve date, description, type text and
 * TaskStatus value.
 */
using System;

namespace GARTARO.Domain
{
    public class ManagerTask
    {
        public Guid TaskId { get; set; }

        public Guid ManProcId { get; set; }

        public DateTime ResolveDate { get; set; }

        public string Description { get; set; }

        public string TaskType { get; set; }

        public TaskStatus TaskStatus { get; set; }
    }
}
