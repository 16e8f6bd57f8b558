/*
 * Holds one procedure row as the controller's GetProcedures returns it.
 * ProcedureListTabExternal.MapToProcedures turns each row into a ProcedureInfo for display,
 * joining the debtor and type names and formatting the dates.
 */
using System;

namespace GARTARO.MonitoringProcedures.ProcedureList.DataModels
{
    public class DataProcedureInfo
    {
        public Guid ManprocId { get; set; }
        public string DebtorName { get; set; }
        public Guid ProcedureTypeId { get; set; }
        public string ProcedureTypeName { get; set; }
        public string CaseNumber { get; set; }
        public DateTime ProcedureStart { get; set; }
        public DateTime? NextSessionDate { get; set; }
        public string Region1 { get; set; }
        public bool IsClosed { get; set; }
    }
}
