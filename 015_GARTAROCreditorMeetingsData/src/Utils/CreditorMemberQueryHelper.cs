/*
 * Holds reusable SQL text fragments for selecting and filtering creditor claims and registry rows.
 * They work only inside queries that alias the claim table as CC and the registry table as CR.
 */
namespace GARTARO.CreditorMeetings.Data.Utils
{
    public static class CreditorMemberQueryHelper
    {

        /// <summary>
        /// A claim matches only if all six conditions hold, so any next_id, status or claim_ref_id
        /// value excludes it.
        /// </summary>
        public const string ACTIVE_CLAIMS = @"CC.include = true AND CC.exclude_date IS NULL AND CC.next_id IS NULL AND CC.status IS NULL AND CC.is_archive = false AND CC.claim_ref_id IS NULL";

        /// <summary>
        /// A bare comma-separated column list, so the caller adds SELECT and FROM around it.
        /// </summary>
        public const string SELECT_CLAIM_FIELDS = @"CC.claim_id, CC.date_in, CC.include, CC.claim_date, " +
            "CC.claim_no, CC.claim_ref_id, CC.claim_sum, CC.building_info, CC.building_sum, CC.building_rest, CC.building_premise_info, " +
            "CC.number_line, CC.perc_rate, CC.perc_period, CC.commitment, CC.claim, CC.note, CC.reason, CC.exclude_date, CC.exclude_reason, " +
            "CC.registry_id, CC.author, CC.root_id, CC.prev_id, CC.next_id, CC.canvote, CC.status, CC.datetime_added, CC.commitment_id, " +
            "CC.claim_group_id, CC.is_archive, CC.prev_group_id, CC.comment, CC.receipt_date, CC.casebook_doc_id, CC.transaction_id, CC.man_proc_team_id, " +
            "CC.claim_is_note_vote, CC.save_changed_date, CC.is_mortgaged_property";

        public const string THIRD_NON_BUILDING_REGISTRY = @"CR.building_id IS NULL AND CR.queue = 3 AND (CR.part = 1 OR CR.part = 2)";
        public const string OUT_OF_REGISTRY = @"CR.queue IN (41, 42, 43, 44)";
        public const string LIQUIDATION_QUOTE = @"CR.queue = 50";
        /// <summary>
        /// Equivalent to BUILDING_REGISTRY OR THIRD_AND_FOUR_REGISTRY. The outer parentheses keep
        /// the OR grouped when the fragment is joined with AND.
        /// </summary>
        public const string BUILDING_OR_THIRD_AND_FOUR_REGISTRY = @"(CR.queue = 100 OR ((CR.queue = 10 OR CR.queue = 3) AND (CR.part = 1 OR CR.part = 2)))";
        public const string THIRD_AND_FOUR_REGISTRY = @"((CR.queue = 10 OR CR.queue = 3) AND (CR.part = 1 OR CR.part = 2))";
        public const string BUILDING_REGISTRY = @"CR.queue = 100";
    }
}
