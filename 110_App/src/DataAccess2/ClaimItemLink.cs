/*
 * Attribute-mapped pair of item_id and claim_id columns, linking an item to a claim.
 */
using System;


namespace DataAccess2
{
    class ClaimItemLink
    {
        [GARTARO.DBHelpers.MapToFieldAttribute("item_id")]
public System.Guid ItemId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("claim_id")]
public System.Guid ClaimId { get; set; }
    }
}
