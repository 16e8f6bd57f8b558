/*
 * Item id, optional claim id and a raw json string, each mapped through MapToField.
 */
using GARTARO.DBHelpers;
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class PersonalItemListIds
    {
        [MapToField("item_id")]
        public Guid ItemId { get; set; }

        [MapToField("claim_id")]
        public Guid? ClaimId { get; set; }

        [MapToField("json")]
        public string Json { get; set; }
    }
}
