/*
 * Carries one manager's Guid and three name parts, later joined into a display name.
 */
using System;

namespace GARTARO.MonitoringProcedures.Main.DataModels
{
    public class DataManagerInfo
    {
        public Guid ManagerId { get; set; }
        public string Lastname { get; set; }
        public string Firstname { get; set; }
        public string Middlename { get; set; }
    }
}
