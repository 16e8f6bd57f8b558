/*
 * Holds one payment; the claim form totals SumPaid and shows each entry as a grid row.
 */
using System;
namespace GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps
{
    internal class PaymentHistoryEntry
    {
        public DateTime DatePaid { get; set; }
        public decimal SumPaid { get; set; }
        /// <summary>
        /// Displayed as stored; the form's remaining total comes from the claim sum instead.
        /// </summary>
        public decimal RestSum { get; set; }
    }
}
