/*
 * Pledge details for one claim, linked through ClaimId and RegistryId.
 */
using System;

namespace GARTARO.Domain
{
    public class PawnInfo
    {
        public Guid ClaimId { set; get; }
        public Guid RegistryId { set; get; }
        
        public string PawnNote { set; get; }
        /// <summary>
        /// Nullable, so an absent pledge sum stays null rather than zero.
        /// </summary>
        public System.Nullable<decimal> PawnSum { set; get; }
        public string PawnContract { set; get; }
    }
}
