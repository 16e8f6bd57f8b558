/*
 * Ids of one creditor claim and what it points to: its registry, root, prev/next neighbours,
 * groups, transaction and team.
 */
using GARTARO.DBHelpers;
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class CreditorClaimIds
    {
        [MapToField("claim_id")]
        public Guid ClaimId { get; set; }

        /// <summary>
        /// Only ClaimId, RegistryId and RootId are non-nullable; every other id here may be null.
        /// </summary>
        [MapToField("claim_ref_id")]
        public Guid? ClaimRefId { get; set; }

        [MapToField("registry_id")]
        public Guid RegistryId { get; set; }

        [MapToField("root_id")]
        public Guid RootId { get; set; }

        [MapToField("prev_id")]
        public Guid? PrevId { get; set; }

        [MapToField("next_id")]
        public Guid? NextId { get; set; }

        [MapToField("claim_group_id")]
        public Guid? ClaimGroupId { get; set; }

        [MapToField("prev_group_id")]
        public Guid? PrevGroupId { get; set; }

        [MapToField("transaction_id")]
        public Guid? TransactionId { get; set; }

        [MapToField("man_proc_team_id")]
        public Guid? ManProcTeamId { get; set; }
    }
}
