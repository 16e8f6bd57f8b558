/*
 * Plain data holder for one assembly participant, with no logic or validation. It carries the same
 * claim sum, voting-right and four vote-percentage fields as AssemblyGroupClaim, plus identity,
 * status, counters and a registration time.
 */
using System;

namespace OBVEVO.Model.Assembly
{
    public class AssemblyParticipant
    {
        public Guid ID { get; set; }
        public string Name { get; set; }
        public string Address { get; set; }
        public string RepresentativeName { get; set; }
        public bool Registred { get; set; }
        public decimal ClaimSum { get; set; }
        public decimal ClaimPawnSum { get; set; }
        public string ClaimSumPercent { get; set; }
        public string Document { get; set; }
        public string Status { get; set; }
        public bool CanVote { get; set; }
        public Guid ManProcID { get; set; }
        public int NumberInclude { get; set; }
        public int NumberNotInclude { get; set; }
        public decimal VotePercent { get; set; }
        public decimal PresentVotePercent { get; set; }
        public decimal VoteUnsecuredPercent { get; set; }
        public decimal PresentVoteUnsecuredPercent { get; set; }
        public string PassportData { get; set; }
        /// <summary>
        /// Lists the claim groups this participant belongs to; the array stays null until assigned.
        /// </summary>
        public Guid[] ClaimGroupIdArray { get; set; }
        /// <summary>
        /// Registration time is kept as a string, not a DateTime, so nothing here parses or checks
        /// it.
        /// </summary>
        public string RegistrationTime { get; set; }
        public bool VoteNotAllClaims { get; set; }
    }
}
