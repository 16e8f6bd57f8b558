using OBVEVO.Data;
using System;

namespace GARTARO.Data.CS.Documents.AdvanceReport
{
    /// <summary>
    /// What the advance report shows, as AdvanceReportData.GetReportData fills it from the
    /// procedure, its debtor and manager and the chosen expenses.
    /// </summary>
    public class AdvanceReportModel
    {
        public string ShortManagerName { get; set; }

        public DateTime AdvanceReportDate { get; set; }

        /// <summary>The total of the chosen expenses, as a positive amount.</summary>
        public decimal Sum { get; set; }

        public string DebtorName { get; set; }

        public DBCommon.ManagerProcedureType ProcedureType { get; set; }

        public string OKPO { get; set; }

        /// <summary>A citizen's procedure: debt restructuring, property realization or a deceased debtor's.</summary>
        public bool IsPhysical
        {
            get
            {
                return ProcedureType == DBCommon.ManagerProcedureType.DebtRestructuring
                    || ProcedureType == DBCommon.ManagerProcedureType.PropertyRealization
                    || ProcedureType == DBCommon.ManagerProcedureType.DeceasedDebtor;
            }
        }
    }
}
