/*
 * Links one item id to one claim id, both non-nullable, mapped to item_id and claim_id.
 */
using GARTARO.DBHelpers;
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class ItemListCreditorClaimIds
    {
        [MapToField("item_id")]
        public Guid ItemId { get; set; }

        [MapToField("claim_id")]
        public Guid ClaimId { get; set; }
    }
}
