/*
 * Plain data holder for one claim group at an assembly, with no logic or validation. Sums and the
 * four vote percentages are decimals, while ClaimSumPercent is kept as a string, so formatting
 * happens wherever it is filled.
 */
using System;
using OBVEVO.Data.BO;

namespace OBVEVO.Model.Assembly
{
    public class AssemblyGroupClaim
    {
        public Guid ID { get; set; }
        /// <summary>
        /// Ties the group to any number of creditor IDs; being an array reference, it stays null
        /// until assigned.
        /// </summary>
        public Guid[] CreditorsIdArray { get; set; }
        public bool Registred { get; set; }
        public decimal ClaimSum { get; set; }
        public decimal ClaimPawnSum { get; set; }
        public string ClaimSumPercent { get; set; }
        public bool CanVote { get; set; }
        public Guid ManProcID { get; set; }
        public decimal VotePercent { get; set; }
        public decimal PresentVotePercent { get; set; }
        public decimal VoteUnsecuredPercent { get; set; }
        public decimal PresentVoteUnsecuredPercent { get; set; }
        public string RepresentativeName { get; set; }
        public string Document { get; set; }
    }
}
