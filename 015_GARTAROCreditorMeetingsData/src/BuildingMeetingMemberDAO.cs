/*
 * Loads the voting members for a creditors' meeting when building claims are involved. Registry
 * queue 100 is admitted next to queues 10 and 3 with parts 1 or 2. GetMembers fills one
 * CreditorMemberDS with contacts, registry rows and ordinary claims, and runs the base class's
 * commitment and group-sum steps on it. It then loads queue-100 claims into a second dataset,
 * filters them, zeroes their claim_sum and imports them. The two final base steps, removing
 * creditors without claims and calculating non-voting claims, run on the merged data. Every query
 * takes @meeting_date and @manproc_id and keeps only claims that are included, not excluded or
 * archived, and have null next_id, status and claim_ref_id.
 */
using GARTARO.CreditorMeetings.Data.DataSet;
using GARTARO.CreditorMeetings.Data.Utils;
using System;
using System.Data;
using System.Linq;
using System.Text;
using log4net;

namespace GARTARO.CreditorMeetings.Data
{
    public class BuildingMeetingMemberDAO : CreditorMeetingMemberDAO
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(BuildingMeetingMemberDAO));
        
        public BuildingMeetingMemberDAO(IDbConnection conn) : base(conn)
        {
        }

        /// <summary>
        /// DISTINCT is needed because the join to CreditorClaim repeats a registry row once for
        /// each matching claim.
        /// </summary>
        protected override string GetCreditorRegistryQuery()
        {
            var sb = new StringBuilder();
            sb.Append("SELECT DISTINCT CR.* FROM CreditorRegistry as CR ");
            sb.Append("INNER JOIN CreditorClaim as CC ");
            sb.Append("ON CC.registry_id = CR.registry_id ");
            sb.Append("WHERE ");
            sb.Append("(CR.queue = 100 OR ((CR.queue = 10 OR CR.queue = 3) AND (CR.part = 1 OR CR.part = 2)))");
            sb.Append(" AND ");
            sb.Append("CC.include = true AND CC.exclude_date IS NULL AND CC.next_id IS NULL AND CC.status IS NULL AND CC.is_archive = false AND CC.claim_ref_id IS NULL");
            sb.Append(" AND CC.date_in <= @meeting_date ");
            sb.Append(" AND CR.manproc_id = @manproc_id;");

            return sb.ToString();
        }

        /// <summary>
        /// Returns each contact that has at least one matching claim under either queue rule;
        /// DISTINCT collapses the repeats caused by several registry rows or claims.
        /// </summary>
        protected override string GetCreditorQuery()
        {
            var sb = new StringBuilder();
            sb.Append("SELECT DISTINCT C.* FROM ((Contact as C ");
            sb.Append("INNER JOIN CreditorRegistry as CR ");
            sb.Append("ON CR.contact_id = C.contact_id) ");
            sb.Append("INNER JOIN CreditorClaim as CC ");
            sb.Append("ON CC.registry_id = CR.registry_id) ");
            sb.Append("WHERE ");
            sb.Append("(CR.queue = 100 OR ((CR.queue = 10 OR CR.queue = 3) AND (CR.part = 1 OR CR.part = 2)))");
            sb.Append(" AND ");
            sb.Append("CC.include = true AND CC.exclude_date IS NULL AND CC.next_id IS NULL AND CC.status IS NULL AND CC.is_archive = false AND CC.claim_ref_id IS NULL");
            sb.Append(" AND CC.date_in <= @meeting_date ");
            sb.Append(" AND CR.manproc_id = @manproc_id;");
            
            return sb.ToString();
        }

        /// <summary>
        /// The ordinary claims use only queues 10 and 3, without 100, and the sum of paid history
        /// amounts comes back as _sum_paid. The LEFT JOIN keeps claims that have no history, and
        /// these get a NULL sum. HAVING keeps grouped claims, claims with nothing paid and partly
        /// paid claims. For example, a claim_sum of 1000 with 400 paid is kept, while 1000 paid
        /// drops it.
        /// </summary>
        protected override string GetClaimWithSumQuery()
        {
            var sb = new StringBuilder();
            sb.Append("SELECT ");
            sb.Append(
                "CC.claim_id, CC.date_in, CC.include, CC.claim_date, CC.claim_no, CC.claim_ref_id, CC.claim_sum, CC.building_info, CC.building_sum, CC.building_rest, CC.building_premise_info, CC.number_line, CC.perc_rate, CC.perc_period, CC.commitment, CC.claim, CC.note, CC.reason, CC.exclude_date, CC.exclude_reason, CC.registry_id, CC.author, CC.root_id, CC.prev_id, CC.next_id, CC.canvote, CC.status, CC.datetime_added, CC.commitment_id, CC.claim_group_id, CC.is_archive, CC.prev_group_id, CC.comment, CC.receipt_date, CC.casebook_doc_id, CC.transaction_id, CC.man_proc_team_id, CC.claim_is_note_vote, CC.save_changed_date, CC.is_mortgaged_property"); 
            sb.Append(", SUM(CCH.sum_paid) as _sum_paid ");
            sb.Append("FROM ((CreditorClaim as CC ");
            sb.Append("INNER JOIN CreditorRegistry as CR ON CC.registry_id = CR.registry_id) ");
            sb.Append("LEFT JOIN CreditorClaimHistory as CCH ON CC.claim_id = CCH.claim_id) ");
            sb.Append("WHERE ");
            sb.Append("((CR.queue = 10 OR CR.queue = 3) AND (CR.part = 1 OR CR.part = 2))");
            sb.Append(" AND ");
            sb.Append("CC.include = true AND CC.exclude_date IS NULL AND CC.next_id IS NULL AND CC.status IS NULL AND CC.is_archive = false AND CC.claim_ref_id IS NULL");
            sb.Append(" AND CC.date_in <= @meeting_date AND CR.manproc_id = @manproc_id ");
            sb.Append("GROUP BY ");
            // Every selected claim column is repeated here because the SUM aggregate requires each
            // non-aggregated column to be grouped.
            sb.Append(
                "CC.claim_id, CC.date_in, CC.include, CC.claim_date, CC.claim_no, CC.claim_ref_id, CC.claim_sum, CC.building_info, CC.building_sum, CC.building_rest, CC.building_premise_info, CC.number_line, CC.perc_rate, CC.perc_period, CC.commitment, CC.claim, CC.note, CC.reason, CC.exclude_date, CC.exclude_reason, CC.registry_id, CC.author, CC.root_id, CC.prev_id, CC.next_id, CC.canvote, CC.status, CC.datetime_added, CC.commitment_id, CC.claim_group_id, CC.is_archive, CC.prev_group_id, CC.comment, CC.receipt_date, CC.casebook_doc_id, CC.transaction_id, CC.man_proc_team_id, CC.claim_is_note_vote, CC.save_changed_date, CC.is_mortgaged_property");
            sb.Append(" HAVING CC.claim_group_id IS NOT NULL OR SUM(CCH.sum_paid) IS NULL OR CC.claim_sum > SUM(CCH.sum_paid);");
            
            return sb.ToString();
        }

        /// <summary>
        /// Returns queue-100 claims with _hist_count, the number of history rows for each claim.
        /// COUNT of hist_id over the LEFT JOIN gives 0 when a claim has no history. HAVING keeps
        /// ungrouped claims only when they have no history, but it keeps grouped claims whatever
        /// their count, so the history check for a whole group is done in AddBuildingCreditorInDS.
        /// </summary>
        private string GetClaimWithSumQueryBuilding()
        {
            var sb = new StringBuilder();
            sb.Append("SELECT ");
            sb.Append(
                "CC.claim_id, CC.date_in, CC.include, CC.claim_date, CC.claim_no, CC.claim_ref_id, CC.claim_sum, CC.building_info, CC.building_sum, CC.building_rest, CC.building_premise_info, CC.number_line, CC.perc_rate, CC.perc_period, CC.commitment, CC.claim, CC.note, CC.reason, CC.exclude_date, CC.exclude_reason, CC.registry_id, CC.author, CC.root_id, CC.prev_id, CC.next_id, CC.canvote, CC.status, CC.datetime_added, CC.commitment_id, CC.claim_group_id, CC.is_archive, CC.prev_group_id, CC.comment, CC.receipt_date, CC.casebook_doc_id, CC.transaction_id, CC.man_proc_team_id, CC.claim_is_note_vote, CC.save_changed_date, CC.is_mortgaged_property"); 
            sb.Append(", SUM(CCH.sum_paid) as _sum_paid, COUNT(CCH.hist_id) as _hist_count ");
            sb.Append("FROM ((CreditorClaim as CC ");
            sb.Append("INNER JOIN CreditorRegistry as CR ON CC.registry_id = CR.registry_id) ");
            sb.Append("LEFT JOIN CreditorClaimHistory as CCH ON CC.claim_id = CCH.claim_id) ");
            sb.Append("WHERE ");
            sb.Append("CR.queue = 100");
            sb.Append(" AND ");
            sb.Append("CC.include = true AND CC.exclude_date IS NULL AND CC.next_id IS NULL AND CC.status IS NULL AND CC.is_archive = false AND CC.claim_ref_id IS NULL");
            sb.Append(" AND CC.date_in <= @meeting_date AND CR.manproc_id = @manproc_id ");
            sb.Append("GROUP BY ");
            sb.Append(
                "CC.claim_id, CC.date_in, CC.include, CC.claim_date, CC.claim_no, CC.claim_ref_id, CC.claim_sum, CC.building_info, CC.building_sum, CC.building_rest, CC.building_premise_info, CC.number_line, CC.perc_rate, CC.perc_period, CC.commitment, CC.claim, CC.note, CC.reason, CC.exclude_date, CC.exclude_reason, CC.registry_id, CC.author, CC.root_id, CC.prev_id, CC.next_id, CC.canvote, CC.status, CC.datetime_added, CC.commitment_id, CC.claim_group_id, CC.is_archive, CC.prev_group_id, CC.comment, CC.receipt_date, CC.casebook_doc_id, CC.transaction_id, CC.man_proc_team_id, CC.claim_is_note_vote, CC.save_changed_date, CC.is_mortgaged_property");
            sb.Append(" HAVING CC.claim_group_id IS NOT NULL OR COUNT(CCH.hist_id) = 0;");

            return sb.ToString();
        }

        public override CreditorMemberDS GetMembers(Guid manprocId, DateTime? meetingDate = null)
        {
            var creditorMemberDs = new CreditorMemberDS();

            // Relations are set up on the empty dataset, and the tables are then filled parent
            // first: Contact, then CreditorRegistry, then CreditorClaim.
            CreditorMemberRelationsHelper.CreateRelations(creditorMemberDs);

            FillCreditorMemberDS(GetCreditorQuery(), creditorMemberDs, "Contact", manprocId, meetingDate);

            FillCreditorMemberDS(GetCreditorRegistryQuery(), creditorMemberDs, "CreditorRegistry", manprocId, meetingDate);

            FillCreditorMemberDS(GetClaimWithSumQuery(), creditorMemberDs, "CreditorClaim", manprocId, meetingDate);

            // The commitment and group-sum steps run before the building claims are imported, so
            // they never see those rows.
            FillCommitmentTable(creditorMemberDs);

            CalculateGroupSum(creditorMemberDs);

            // Building claims are loaded into a separate dataset so that they can be filtered and
            // altered before any of them reaches the member dataset.
            var buildingMemberDS = new CreditorMemberDS();
            FillCreditorMemberDS(GetClaimWithSumQueryBuilding(), buildingMemberDS, "CreditorClaim", manprocId, meetingDate);
            AddBuildingCreditorInDS(creditorMemberDs, buildingMemberDS);

            // This runs after the import, so the removal sees the imported building claims as
            // well.
            RemoveCreditorsWithoutClaims(creditorMemberDs);

            CalculateNonVotingClaims(creditorMemberDs);

            return creditorMemberDs;
        }

        /// <summary>
        /// A building claim is copied into memberDS only if its building_sum is positive. An
        /// ungrouped claim also needs _hist_count of 0, and a grouped claim needs 0 for every row
        /// of its group found in buildingDS. For example, in group G, claim A with a count of 0 is
        /// still skipped when claim B has a count of 2.
        /// </summary>
        private static void AddBuildingCreditorInDS(CreditorMemberDS memberDS, CreditorMemberDS buildingDS)
        {
            // Only rows with a non-null group id are grouped here, and only the rows that the
            // building query returned are checked.
            var buildingGroups = buildingDS.CreditorClaim
                .Where(t => !t.Isclaim_group_idNull())
                .GroupBy(t => t.claim_group_id);

            foreach (var creditorClaimInfo in buildingDS.CreditorClaim)
            {
                if (creditorClaimInfo.building_sum <= 0)
                    continue;

                if (creditorClaimInfo.Isclaim_group_idNull())
                {
                    if (creditorClaimInfo._hist_count != 0)
                        continue;
                }
                else
                {
                    var group = buildingGroups.FirstOrDefault(x => x.Key == creditorClaimInfo.claim_group_id);
                    if (group == null || group.Any(x => x._hist_count != 0))
                        continue;
                }

                // The claim_sum is zeroed on the row in buildingDS before the import, so the copy
                // in memberDS keeps its building_sum but has a claim_sum of 0.
                if (creditorClaimInfo.claim_sum != 0) 
                    creditorClaimInfo.claim_sum = 0;

                memberDS.CreditorClaim.ImportRow(creditorClaimInfo);
            }
        }
    }
}
