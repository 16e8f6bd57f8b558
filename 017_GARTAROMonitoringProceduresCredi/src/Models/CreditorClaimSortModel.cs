/*
 * Sort direction for each tab column. AddSort in DAOCreditorClaimTab skips None and orders by
 * these fields in a fixed priority.
 */
using GARTARO.MonitoringProcedures.Seed.Enums;

namespace GARTARO.MonitoringProcedures.CreditorClaim.Models
{
    public class CreditorClaimSortModel
    {
        /// <summary>
        /// Applies to both the debtor name and the procedure short name.
        /// </summary>
        public SortOrder ProcedureSort { get; set; }
        public SortOrder CreditorSort { get; set; }
        public SortOrder ReceivingCreditorDemandSort { get; set; }
        public SortOrder ClaimReviewSentSort { get; set; }
        public SortOrder CreditorsDemandRegisteredSort { get; set; }
    }
}
