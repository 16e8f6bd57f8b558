using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    /// <summary>
    /// Claim line for a debtor-person procedure; Queue and Part are plain ints here, while
    /// CreditorClaimInfo holds them as bytes.
    /// </summary>
    public class CreditorClaimFafLmodel
    {
        public Guid CreditorId { get; set; }
        public decimal ClaimSum { get; set; }
        public int Queue { get; set; }
        public int Part { get; set; }
        /// <summary>
        /// SumPaid is the amount already paid on the claim; ClaimSum holds the claimed total.
        /// </summary>
        public decimal SumPaid { get; set; } //4.0.0.17 Оплаченная сумма
        public string ClaimName { get; set; } //4.0.0.17
        /// <summary>
        /// Position of the line in the registry, as a long.
        /// </summary>
        public long NumberLine { get; set; } //4.0.0.16 Порядковый номер строки в реестре
        public string Commitment { get; set; } // обеспечительные меры дфх 4.0.1.12 
        public string Claim { get; set; } // кратка яобоснов требовани
        public List<ClaimHistoryFAFLModel> ClaimHistory { get; set; }
        /// <summary>
        /// Основание возникновения требований
        /// </summary>
        public string Reason { get; set; }
    }
}
