/*
 * Carries one history entry of a creditor claim: payment dates, amount and percent, plus comment
 * texts; every figure and date is nullable.
 */
using System;

namespace GARTARO.Domain
{
    public class CreditorClaimHistoryInfo
    {
        public string Comment { get; set; }
        public DateTime? DatePaid { get; set; }
        public DateTime? PaidDateIn { get; set; }
        public decimal? SumPaid { get; set; }
        public string HistoryNote { get; set; }
        public decimal? Percent { get; set; }
    }
}
