/*
 * Ids of one creditor claim history entry, linking to its claim, its root and an outcome, with
 * prev_id and next_id chaining entries.
 */
using GARTARO.DBHelpers;
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class CreditorClaimHistoryIds
    {
        [MapToField("hist_id")]
        public Guid HistId { get; set; }

        [MapToField("claim_id")]
        public Guid ClaimId { get; set; }

        [MapToField("root_id")]
        public Guid RootId { get; set; }

        /// <summary>
        /// PrevId, NextId and OutcomeId can hold null, unlike HistId, ClaimId and RootId.
        /// </summary>
        [MapToField("prev_id")]
        public Guid? PrevId { get; set; }

        [MapToField("next_id")]
        public Guid? NextId { get; set; }

        [MapToField("outcome_id")]
        public Guid? OutcomeId { get; set; }
    }
}
