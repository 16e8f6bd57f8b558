/*
 * Attribute-mapped row joining a claim to a registry, a root, a group, a transaction and a
 * man_proc_team id; only ClaimId, RegistryId and RootId are non-nullable Guids, so every other
 * link may be missing.
 */
using System;


namespace DataAccess2
{
    class ClaimRouting
    {
        [GARTARO.DBHelpers.MapToFieldAttribute("claim_id")]
public System.Guid ClaimId { get; set; }
/// <summary>
/// Separate from ClaimId and nullable, so a claim can be routed without a reference id.
/// </summary>
[GARTARO.DBHelpers.MapToFieldAttribute("claim_ref_id")]
public System.Nullable<System.Guid> ClaimRefId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("registry_id")]
public System.Guid RegistryId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("root_id")]
public System.Guid RootId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("prev_id")]
public System.Nullable<System.Guid> PreviousId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("next_id")]
public System.Nullable<System.Guid> NextId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("claim_group_id")]
public System.Nullable<System.Guid> ClaimGroupId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("prev_group_id")]
public System.Nullable<System.Guid> PreviousGroupId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("transaction_id")]
public System.Nullable<System.Guid> TransactionId { get; set; }
/// <summary>
/// The property name keeps the abbreviation used by the man_proc_team_id column.
/// </summary>
[GARTARO.DBHelpers.MapToFieldAttribute("man_proc_team_id")]
public System.Nullable<System.Guid> ManProcTeamId { get; set; }
    }
}
