/*
 * Describes one participant: identity and address, representative and passport text, registration
 * state and time, claim amounts, voting flags, two counters, vote shares and links to group claims
 * by Guid. Each property passes through to its field without checks, so the object is a mutable
 * record that other code fills and reads.
 */
using System;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class AssemblyParticipant
    {
        private Guid id;
        private string name;
        private string address;
        private string representativeName;
        private bool registred;
        private decimal claimSum;
        private decimal claimPawnSum;
        /// <summary>
        /// This value is stored as text while the vote shares below are decimals, so it is not
        /// checked against ClaimSum.
        /// </summary>
        private string claimSumPercent;
        private string document;
        /// <summary>
        /// Status is free text, and no set of allowed values is enforced here.
        /// </summary>
        private string status;
        private bool canVote;
        private Guid manProcID;
        /// <summary>
        /// Both int counters start at 0. Nothing ties their values to ClaimGroupIdArray or to any
        /// other field.
        /// </summary>
        private int numberInclude;
        private int numberNotInclude;
        private decimal votePercent;
        private decimal presentVotePercent;
        private decimal voteUnsecuredPercent;
        private decimal presentVoteUnsecuredPercent;
        /// <summary>
        /// PassportData is one free-form string, held in memory as given.
        /// </summary>
        private string passportData;
        /// <summary>
        /// The getter hands out the stored array itself, so edits to its elements are seen by this
        /// object. It is null until assigned.
        /// </summary>
        private Guid[] claimGroupIdArray;
        /// <summary>
        /// The registration time is a string, so no parsing or time zone is applied, and sorting by
        /// it compares text, not times.
        /// </summary>
        private string registrationTime;
        /// <summary>
        /// Defaults to false, as do Registred and CanVote. Nothing here links it to the include
        /// counters.
        /// </summary>
        private bool voteNotAllClaims;

        public Guid ID
        {
            get { return this.id; }
            set { this.id = value; }
        }

        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        public string Address
        {
            get { return this.address; }
            set { this.address = value; }
        }

        public string RepresentativeName
        {
            get { return this.representativeName; }
            set { this.representativeName = value; }
        }

        public bool Registred
        {
            get { return this.registred; }
            set { this.registred = value; }
        }

        public decimal ClaimSum
        {
            get { return this.claimSum; }
            set { this.claimSum = value; }
        }

        public decimal ClaimPawnSum
        {
            get { return this.claimPawnSum; }
            set { this.claimPawnSum = value; }
        }

        public string ClaimSumPercent
        {
            get { return this.claimSumPercent; }
            set { this.claimSumPercent = value; }
        }

        public string Document
        {
            get { return this.document; }
            set { this.document = value; }
        }

        public string Status
        {
            get { return this.status; }
            set { this.status = value; }
        }

        public bool CanVote
        {
            get { return this.canVote; }
            set { this.canVote = value; }
        }

        public Guid ManProcID
        {
            get { return this.manProcID; }
            set { this.manProcID = value; }
        }

        public int NumberInclude
        {
            get { return this.numberInclude; }
            set { this.numberInclude = value; }
        }

        public int NumberNotInclude
        {
            get { return this.numberNotInclude; }
            set { this.numberNotInclude = value; }
        }

        public decimal VotePercent
        {
            get { return this.votePercent; }
            set { this.votePercent = value; }
        }

        public decimal PresentVotePercent
        {
            get { return this.presentVotePercent; }
            set { this.presentVotePercent = value; }
        }

        public decimal VoteUnsecuredPercent
        {
            get { return this.voteUnsecuredPercent; }
            set { this.voteUnsecuredPercent = value; }
        }

        public decimal PresentVoteUnsecuredPercent
        {
            get { return this.presentVoteUnsecuredPercent; }
            set { this.presentVoteUnsecuredPercent = value; }
        }

        public string PassportData
        {
            get { return this.passportData; }
            set { this.passportData = value; }
        }

        public Guid[] ClaimGroupIdArray
        {
            get { return this.claimGroupIdArray; }
            set { this.claimGroupIdArray = value; }
        }

        public string RegistrationTime
        {
            get { return this.registrationTime; }
            set { this.registrationTime = value; }
        }

        public bool VoteNotAllClaims
        {
            get { return this.voteNotAllClaims; }
            set { this.voteNotAllClaims = value; }
        }
    }
}
