/*
 * Request the page sends to SwitchToProcedure to open one procedure.
 */
using System;

namespace GARTARO.MonitoringProcedures.ProcedureList.Models
{
    internal class SwitchProcedureVM
    {
        public Guid manprocId { get; set; }
        public bool isClosed { get; set; }
    }
}
