/*
 * Plain log entry tying an action and section type to a user, a ManProcId and a record by Guid,
 * with time, description, table name and file path.
 */
using System;

namespace OBVEVO.Domain.Logs
{
    public class LogInfo
    {
        public Guid LogId { get; set; }

        public Guid ManProcId { get; set; }

        public Guid UserId { get; set; }

        public Guid RecordId { get; set; }

        public DateTime RecordDate { get; set; }

        public ActionType ActionType { get; set; }

        public SectionType SectionType { get; set; }

        public string Description { get; set; }

        public string TableName { get; set; }

        public string FilePath { get; set; }
    }
}
