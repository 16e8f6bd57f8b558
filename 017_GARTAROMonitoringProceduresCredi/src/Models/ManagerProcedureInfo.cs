/*
 * Identifies a procedure row by its own id, its debtor and its procedure type, with names for
 * display.
 */
using System;

namespace GARTARO.MonitoringProcedures.CreditorClaim.Models
{
    public class ManagerProcedureInfo
    {
        public Guid ManProcId { get; set; }
        public Guid DebtorId { get; set; }
        public string DebtorName { get; set; }
        public Guid ProcedureId { get; set; }
        public string ProcedureShortName { get; set; }
    }
}
