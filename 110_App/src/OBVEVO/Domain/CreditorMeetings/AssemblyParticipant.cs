/*
 * Describes one participant of a meeting: identity, representative, registration and voting state,
 * claim sums, include and not-include counts, quorum percentages, passport and registration-time
 * text, and the IDs of the group claims it belongs to. It is a plain property holder with no
 * logic.
 */
using System;

namespace OBVEVO.Domain.CreditorMeetings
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

        //{ is quorum for claims
        public decimal VotePercent { get; set; }

        public decimal PresentVotePercent { get; set; }

        public decimal VoteUnsecuredPercent { get; set; }

        public decimal PresentVoteUnsecuredPercent { get; set; }
        //}

        public string PassportData { get; set; }

        /// <summary>
        /// Null until assigned, because there is no initializer, so readers must check it before
        /// iterating.
        /// </summary>
        public Guid[] ClaimGroupIdArray { get; set; }
        /// <summary>
        /// Kept as text rather than DateTime, so no format or parsing is enforced here.
        /// </summary>
        public string RegistrationTime { get; set; }
        /// <summary>
        /// На текущем собрании кредитор зарегистрирован и допущен к голосованию не по всем своим требованиям 
        /// </summary>
        public bool VoteNotAllClaims { get; set; }
    }
}
