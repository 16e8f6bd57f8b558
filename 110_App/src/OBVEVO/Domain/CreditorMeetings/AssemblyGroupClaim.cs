/*
 * Carries one grouped claim for a meeting: the IDs of the creditors sharing it, registration and
 * voting flags, total and pawn sums, a percent kept as text, and four quorum percentages.
 */
using System;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class AssemblyGroupClaim
    {
        public Guid ID { get; set; }

        /// <summary>
        /// Null until assigned, because there is no initializer.
        /// </summary>
        public Guid[] CreditorsIdArray { get; set; }

        public bool Registred { get; set; }

        public decimal ClaimSum { get; set; }

        public decimal ClaimPawnSum { get; set; }

        public string ClaimSumPercent { get; set; }

        public bool CanVote { get; set; }

        public Guid ManProcID { get; set; }

        //{ is quorum for group claims
        public decimal VotePercent { get; set; }

        public decimal PresentVotePercent { get; set; }

        public decimal VoteUnsecuredPercent { get; set; }

        public decimal PresentVoteUnsecuredPercent { get; set; }
        //}

        public string RepresentativeName { get; set; }

        public string Document { get; set; }
    }
}
