/*
 * Data record for one task, linked through ManProcId, with a resolve date, type text and a
 * TaskStatus.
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
