/*
 * Holds one group claim: the creditor Guids it covers, registration and voting flags, claim
 * amounts and several vote shares, all as settable values with no logic. Nothing here derives one
 * field from another, so the caller must fill the percentage fields, and they can disagree with
 * ClaimSum if they are not recomputed.
 */
using System;

namespace OBVEVO.Domain.CreditorMeetings
{
   public class AssemblyGroupClaim
    {
        private Guid id;
        /// <summary>
        /// The getter and setter pass the array by reference, so changing its elements through the
        /// getter changes this object. It is null until set.
        /// </summary>
        private Guid[] creditorsIdArray;
        private bool registred;
        private decimal claimSum;
        private decimal claimPawnSum;
        /// <summary>
        /// Unlike the decimal vote shares, this percentage is kept as text, so no arithmetic or
        /// rounding happens on it here.
        /// </summary>
        private string claimSumPercent;
        private bool canVote;
        /// <summary>
        /// Defaults to Guid.Empty, as ID does, until a value is assigned.
        /// </summary>
        private Guid manProcID;
        /// <summary>
        /// Decimal avoids binary rounding, so a share such as 33.33 is stored exactly as given.
        /// </summary>
        private decimal votePercent;
        private decimal presentVotePercent;
        private decimal voteUnsecuredPercent;
        private decimal presentVoteUnsecuredPercent;
        private string representativeName;
        private string document;

        public Guid ID
        {
            get { return this.id; }
            set { this.id = value; }
        }

        public Guid[] CreditorsIdArray
        {
            get { return this.creditorsIdArray; }
            set { this.creditorsIdArray = value; }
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

        public string RepresentativeName
        {
            get { return this.representativeName; }
            set { this.representativeName = value; }
        }

        public string Document
        {
            get { return this.document; }
            set { this.document = value; }
        }
    }
}
