/*
 * Per-procedure transfer switches for the procedure in ManProcID; each Boolean flag (CTB, the four
 * Datamart sends, debtor payer, Km for bidding) is false until set.
 */
using System;

namespace OBVEVO.CaseBook
{
    public class DataTransferProcedureInfoShort
    {
        public Guid ManProcID { get; set; }

        public Boolean AllowCTB { get; set; }
        
        public Boolean AllowSendRegistryToDatamart { get; set; }

        public Boolean AllowSendReportToDatamart { get; set; }

        public Boolean AllowSendKmToDatamart { get; set; }

        public Boolean AllowSendRttToDatamart { get; set; }
        
        public Boolean IsDeptorPayer { get; set; }

        public Boolean SendKmForBidding { get; set; }
    }
}
