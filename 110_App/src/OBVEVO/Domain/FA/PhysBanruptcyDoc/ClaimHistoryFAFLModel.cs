/*
 * Pairs an amount paid with its incoming date, which is kept as a string.
 */
using System;

namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    public class ClaimHistoryFAFLModel
    {
        public decimal SumPaid { get; set; }
        public String DateIn { get; set; }
    }
}
