/*
 * Carries a procedure's type text, identifiers and case number with Allow flags. Nothing here
 * reads or derives them, so they hold only what callers set.
 */
using System;

namespace OBVEVO.Domain.Procedures
{
    public class ProcedureInfo
    {
        public string ProcType { get; set; }
        public Guid ProcedureId { get; set; }
        public string CaseNo { get; set; }
        public Guid ManProcID { get; set; }
        public bool AllowCTB { get; set; }
        public bool AllowSendRegistryToDatamart { get; set; }
        public bool AllowSendReportToDatamart { get; set; }
        public bool AllowSendKmToDatamart { get; set; }
        public bool AllowSendRttToDatamart { get; set; }
    }
}
