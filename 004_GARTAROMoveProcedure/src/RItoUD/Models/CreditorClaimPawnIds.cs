/*
 * Ids of a pawn, its claim and root, with nullable prev and next ids. It has no MapToField tags.
 */
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class CreditorClaimPawnIds
    {
        public Guid PawnId { get; set; }

        public Guid ClaimId { get; set; }

        public Guid RootId { get; set; }

        public Guid? PrevId { get; set; }

        public Guid? NextId { get; set; }
    }
}
