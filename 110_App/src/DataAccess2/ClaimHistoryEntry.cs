/*
 * Attribute-mapped row for a claim history entry, holding the claim id, a required root id,
 * nullable prev_id and next_id columns that point to neighbouring entries by id, and an optional
 * outcome id.
 */
using System;


namespace DataAccess2
{
    class ClaimHistoryEntry
    {
        [GARTARO.DBHelpers.MapToFieldAttribute("hist_id")]
public System.Guid HistoryId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("claim_id")]
public System.Guid ClaimId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("root_id")]
public System.Guid RootId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("prev_id")]
public System.Nullable<System.Guid> PreviousId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("next_id")]
public System.Nullable<System.Guid> NextId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("outcome_id")]
public System.Nullable<System.Guid> OutcomeId { get; set; }
    }
}
