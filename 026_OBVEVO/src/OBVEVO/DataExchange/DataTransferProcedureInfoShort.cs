/*
 * Per-procedure exchange switches keyed by ManProcID: whether CTB, registry, report, Km and Rtt
 * data may go to the datamart, plus IsDeptorPayer and Km-for-bidding flags.
 */
#region using

using System;

#endregion

namespace OBVEVO.DataExchange
{
    public class DataTransferProcedureInfoShort
    {
        public Guid ManProcID { get; set; }

        public bool AllowCTB { get; set; }

        public bool AllowSendRegistryToDatamart { get; set; }

        public bool AllowSendReportToDatamart { get; set; }

        public bool AllowSendKmToDatamart { get; set; }

        public bool AllowSendRttToDatamart { get; set; }

        public bool IsDeptorPayer { get; set; }

        public bool SendKmForBidding { get; set; }
    }
}
