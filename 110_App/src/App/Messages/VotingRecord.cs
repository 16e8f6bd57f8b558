/*
 * Holds one voting entry: its ordinal, vote indices, claim ids, optional start and end dates, a
 * note and an optional amount.
 */
using System;
using System.Collections.Generic;

namespace App.Messages
{
    public class VotingRecord
    {
        /// <summary>
        /// Both lists start empty, so they are non-null unless a caller assigns null.
        /// </summary>
        public VotingRecord()
        {
            ClaimIds = new List<int>();
            VoteIndices = new List<int>();
        }

        public int Ordinal { get; set; }

        public IList<int> VoteIndices { get; set; }

        public IList<int> ClaimIds { get; set; }

        public DateTime? StartDate { get; set; }

        public DateTime? EndDate { get; set; }

        public string Note { get; set; }

        public decimal? Amount { get; set; }
    }
}
