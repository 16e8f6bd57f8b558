using System;

namespace GARTARO.Data.CS.MassPayment.Model
{
    /// <summary>
    /// Информация об оплаченные суммы по реестру
    /// </summary>
    public class ClaimPaidInfo
    {
        public Guid ClaimID;
        /// <summary>
        /// Claim group; null when the claim has none.
        /// </summary>
        public Guid? ClaimGroupID;
        /// <summary>
        /// Sum paid against this claim.
        /// </summary>
        public decimal Sum;
    }
}
