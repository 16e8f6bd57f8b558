/*
 * Builds the set of creditors who take part in a debtor's meeting for one procedure. It loads
 * contacts, their registry entries and their open claims into one typed data set, then prunes that
 * set in memory. GetMembers drives the sequence: it creates the relations, runs three filtered
 * queries through FillCreditorMemberDS and loads the full commitment list. It then drops fully
 * paid claim groups, drops registry entries and contacts left without claims, and copies each
 * claim's non-voting flag from its commitment. All three queries share one WHERE filter, but the
 * claim query also has a HAVING clause; claims it drops can leave registry entries and contacts
 * empty, and the pruning step removes those.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Text;
using GARTARO.CreditorMeetings.Data.DataSet;
using GARTARO.CreditorMeetings.Data.Interfaces;
using GARTARO.CreditorMeetings.Data.Utils;
using log4net;

namespace GARTARO.CreditorMeetings.Data
{
	public class CreditorMeetingMemberDAO : BaseDAO, IMeetingMemberDAO<CreditorMemberDS>
	{
		#region Fields

		private static readonly ILog _log = LogManager.GetLogger(typeof(CreditorMeetingMemberDAO));

		#endregion

		#region Constructor

		public CreditorMeetingMemberDAO(IDbConnection conn) : base(conn)
		{
			// Each Fill below names one of these source tables, and the mapping sends its rows
			// into the data set table of the same name.
			da.TableMappings.Add("Contact", "Contact");
			da.TableMappings.Add("CreditorRegistry", "CreditorRegistry");
			da.TableMappings.Add("CreditorClaim", "CreditorClaim");
			da.TableMappings.Add("Commitment", "Commitment");
		}

		#endregion

		protected void FillCreditorMemberDS(string commandText, CreditorMemberDS memberDS, string tableMapping, Guid manprocId, DateTime? dateTime)
		{
			try
			{
				using (da.SelectCommand = _conn.CreateCommand())
				{
					da.SelectCommand.CommandText = commandText;

					if (dateTime != null)
					{
						if (commandText.Contains("@date_paid"))
						{
                            da.SelectCommand.AddParameterWithValue("@date_paid", DbType.DateTime, dateTime.Value, _dbParamExtension);
						}
                        da.SelectCommand.AddParameterWithValue("@meeting_date", DbType.DateTime, dateTime.Value, _dbParamExtension);
					}
					else
					{
						// Example: GetCreditorQuery contains " AND CC.date_in <= @meeting_date ".
						// The replace leaves only the surrounding spaces, so the following AND on
						// manproc_id still joins the rest of the WHERE clause.
						da.SelectCommand.CommandText = da.SelectCommand.CommandText.Replace("AND CCH.date_paid <= @date_paid", string.Empty);
						da.SelectCommand.CommandText = da.SelectCommand.CommandText.Replace("AND CC.date_in <= @meeting_date", string.Empty);
					}
					
                    // Bound for every query, dated or not; all three builders filter on
                    // CR.manproc_id.
                    da.SelectCommand.AddParameterWithValue("@manproc_id", DbType.Guid, manprocId, _dbParamExtension);

					(da as DbDataAdapter).Fill(memberDS, tableMapping);
				}
			}
			catch (Exception ex)
			{
				_log.ErrorFormat("Ошибка при заполнении списка кредиторов-участников собрания должника: {0}", ex);
				throw new Exception(String.Format("Ошибка при заполнении списка кредиторов-участников собрания должника:"), ex);
			}
		}

		/// <summary>
		/// Loads every commitment row with no procedure filter; CalculateNonVotingClaims depends on
		/// this table being filled first.
		/// </summary>
		protected void FillCommitmentTable(CreditorMemberDS memberDS)
		{
			try
			{
				using (da.SelectCommand = _conn.CreateCommand())
				{
					da.SelectCommand.CommandText = "SELECT * FROM Commitment";

					(da as DbDataAdapter).Fill(memberDS, "Commitment");
				}
			}
			catch (Exception ex)
			{
				_log.ErrorFormat("Ошибка загрузке списка видов требований: {0}", ex);
				throw new Exception("Ошибка загрузке списка видов требований: {0}", ex);
			}
		}

		/// <summary>
		/// For each claim with a commitment_id, copies non_voting from the matching Commitment row
		/// into the claim's computed flag. Claims without a commitment id, or whose id has no
		/// match, keep the flag's default.
		/// </summary>
		protected void CalculateNonVotingClaims(CreditorMemberDS memberDS)
		{

			foreach (var claimRow in memberDS.CreditorClaim.Where(t => !t.Iscommitment_idNull()))
			{
				var commitmentRow = memberDS.Commitment.FirstOrDefault(t=>t.commitment_id == claimRow.commitment_id);
			
				if (commitmentRow != null)
				{
					claimRow._is_non_voting_comittment = commitmentRow.non_voting;
				}
			}
		}

		/// <summary>
		/// Selects each registry entry of the procedure that has at least one claim passing the
		/// shared filter; DISTINCT collapses entries with several such claims into one row.
		/// </summary>
		protected virtual string GetCreditorRegistryQuery()
		{
			StringBuilder cmdText = new StringBuilder();

			cmdText.Append("SELECT DISTINCT CR.* FROM CreditorRegistry as CR ");
			
			cmdText.Append("INNER JOIN CreditorClaim as CC ");
			cmdText.Append("ON CC.registry_id = CR.registry_id ");

			cmdText.Append("WHERE ");
			cmdText.Append("(");
			cmdText.Append("(");
			// Shared registry filter: entries without a building in queue 3 part 1 or 2, or any
			// entry in queues 41 to 44 or 50. The same text appears in all three queries, so a
			// change to it must be made in all of them.
			cmdText.Append("CR.building_id IS NULL AND CR.queue = 3 AND (CR.part = 1 OR CR.part = 2)");
			cmdText.Append(")");
			cmdText.Append(" OR ");
			cmdText.Append("CR.queue IN (41, 42, 43, 44)");
			cmdText.Append(" OR ");
			cmdText.Append("CR.queue = 50");
			cmdText.Append(")");
			
			cmdText.Append(" AND ");
			// Shared claim filter: included, not excluded, the newest version (no next_id), no
			// status, not archived and not referring to another claim.
			cmdText.Append("CC.include = true AND CC.exclude_date IS NULL AND CC.next_id IS NULL AND CC.status IS NULL AND CC.is_archive = false AND CC.claim_ref_id IS NULL");
			cmdText.Append(" AND CC.date_in <= @meeting_date ");

			cmdText.Append(" AND CR.manproc_id = @manproc_id;");

			return cmdText.ToString();
		}

		/// <summary>
		/// Selects the contacts behind the qualifying registry entries, using the same filter, so
		/// each loaded contact has at least one qualifying claim before pruning.
		/// </summary>
		protected virtual string GetCreditorQuery()
		{
			StringBuilder cmdText = new StringBuilder();

			cmdText.Append("SELECT DISTINCT C.* FROM ((Contact as C ");
			cmdText.Append("INNER JOIN CreditorRegistry as CR ");
			cmdText.Append("ON CR.contact_id = C.contact_id) ");

			cmdText.Append("INNER JOIN CreditorClaim as CC ");
			cmdText.Append("ON CC.registry_id = CR.registry_id) ");

			cmdText.Append("WHERE ");
			cmdText.Append("(");
			cmdText.Append("(");
			cmdText.Append("CR.building_id IS NULL AND CR.queue = 3 AND (CR.part = 1 OR CR.part = 2)");
			cmdText.Append(")");
			cmdText.Append(" OR ");
			cmdText.Append("CR.queue IN (41, 42, 43, 44)");
			cmdText.Append(" OR ");
			cmdText.Append("CR.queue = 50");
			cmdText.Append(")");
			
			cmdText.Append(" AND ");
			cmdText.Append("CC.include = true AND CC.exclude_date IS NULL AND CC.next_id IS NULL AND CC.status IS NULL AND CC.is_archive = false AND CC.claim_ref_id IS NULL");
			cmdText.Append(" AND CC.date_in <= @meeting_date ");
			
			cmdText.Append(" AND CR.manproc_id = @manproc_id;");

			return cmdText.ToString();
		}

		/// <summary>
		/// Selects each qualifying claim with the total of its history payments in _sum_paid. The
		/// LEFT JOIN keeps claims with no history rows, whose SUM is NULL.
		/// </summary>
		protected virtual string GetClaimWithSumQuery()
		{
			StringBuilder cmdText = new StringBuilder();

			cmdText.Append("SELECT ");
			cmdText.Append("CC.claim_id, CC.date_in, CC.include, CC.claim_date, CC.claim_no, CC.claim_ref_id, CC.claim_sum, CC.building_info, CC.building_sum, CC.building_rest, CC.building_premise_info, CC.number_line, CC.perc_rate, CC.perc_period, CC.commitment, CC.claim, CC.note, CC.reason, CC.exclude_date, CC.exclude_reason, CC.registry_id, CC.author, CC.root_id, CC.prev_id, CC.next_id, CC.canvote, CC.status, CC.datetime_added, CC.commitment_id, CC.claim_group_id, CC.is_archive, CC.prev_group_id, CC.comment, CC.receipt_date, CC.casebook_doc_id, CC.transaction_id, CC.man_proc_team_id, CC.claim_is_note_vote, CC.save_changed_date, CC.is_mortgaged_property");
			cmdText.Append(", SUM(CCH.sum_paid) as _sum_paid ");

			cmdText.Append("FROM ((CreditorClaim as CC ");
			cmdText.Append("INNER JOIN CreditorRegistry as CR ");
			cmdText.Append("ON CC.registry_id = CR.registry_id) ");

			cmdText.Append("LEFT JOIN CreditorClaimHistory as CCH ");
			cmdText.Append("ON CC.claim_id = CCH.claim_id) ");
			
			cmdText.Append("WHERE ");
			cmdText.Append("(");
			cmdText.Append("(");
			cmdText.Append("CR.building_id IS NULL AND CR.queue = 3 AND (CR.part = 1 OR CR.part = 2)");
			cmdText.Append(")");
			cmdText.Append(" OR ");
			cmdText.Append("CR.queue IN (41, 42, 43, 44)");
			cmdText.Append(" OR ");
			cmdText.Append("CR.queue = 50");
			cmdText.Append(")");

			cmdText.Append(" AND ");
			cmdText.Append("CC.include = true AND CC.exclude_date IS NULL AND CC.next_id IS NULL AND CC.status IS NULL AND CC.is_archive = false AND CC.claim_ref_id IS NULL");
			cmdText.Append(" AND CC.date_in <= @meeting_date");
			
			cmdText.Append(" AND CR.manproc_id = @manproc_id ");

			cmdText.Append("GROUP BY ");
			cmdText.Append("CC.claim_id, CC.date_in, CC.include, CC.claim_date, CC.claim_no, CC.claim_ref_id, CC.claim_sum, CC.building_info, CC.building_sum, CC.building_rest, CC.building_premise_info, CC.number_line, CC.perc_rate, CC.perc_period, CC.commitment, CC.claim, CC.note, CC.reason, CC.exclude_date, CC.exclude_reason, CC.registry_id, CC.author, CC.root_id, CC.prev_id, CC.next_id, CC.canvote, CC.status, CC.datetime_added, CC.commitment_id, CC.claim_group_id, CC.is_archive, CC.prev_group_id, CC.comment, CC.receipt_date, CC.casebook_doc_id, CC.transaction_id, CC.man_proc_team_id, CC.claim_is_note_vote, CC.save_changed_date, CC.is_mortgaged_property");
			// Keeps a claim if it is grouped (groups are judged together in CalculateGroupSum),
			// has no payments, or is not yet paid off. Example: claim_sum 1000 with payments of
			// 300 and 700 sums to 1000, which is not greater, so the claim is dropped; a single
			// payment of 300 keeps it.
			cmdText.Append(" HAVING CC.claim_group_id IS NOT NULL OR SUM(CCH.sum_paid) IS NULL OR CC.claim_sum > SUM(CCH.sum_paid);");

			return cmdText.ToString();
		}

		/// <summary>
		/// Drops every claim of a group whose total payments reach the claim_sum of the group's
		/// first row. Example: two rows in one group, each with claim_sum 1000, paid 600 and 400.
		/// The total of 1000 &gt;= 1000, so both rows are deleted; payments of 600 and 0 keep both.
		/// </summary>
		protected virtual void CalculateGroupSum(CreditorMemberDS memberDS)
		{

			foreach (var group in memberDS.CreditorClaim.Where(t=>!t.Isclaim_group_idNull()).GroupBy(t=>t.claim_group_id))
			{
				// A claim with no payment rows has a null SUM, which the data set reads as 0.
				decimal sumPaid = group.Sum(t=>t._sum_paid);
				decimal claimSum = group.First().claim_sum;

				if (sumPaid >= claimSum)
				{
					foreach (var claim in group)
					{
						claim.Delete();
					}
				}
			}

			// Delete only marks the filled rows; AcceptChanges removes them from the table, so the
			// linked-row lookups in RemoveCreditorsWithoutClaims no longer see them.
			memberDS.CreditorClaim.AcceptChanges();
		}

		/// <summary>
		/// Removes registry entries with no linked claims left, then contacts with no linked
		/// registry entries left. Registry changes are accepted first, so a contact whose only
		/// entries were just removed is dropped in the same call.
		/// </summary>
		protected virtual void RemoveCreditorsWithoutClaims(CreditorMemberDS memberDS)
		{

			foreach (var row in memberDS.CreditorRegistry.Where(t=>!t.GetLinkedClaims().Any()))
			{
				row.Delete();
			}

			memberDS.CreditorRegistry.AcceptChanges();

			foreach (var row in memberDS.Contact.Where(t=>!t.GetLinkedCreditorRegistry().Any()))
			{
				row.Delete();
			}

			memberDS.Contact.AcceptChanges();
		}

		/// <summary>
		/// Runs the whole load for one procedure. meetingDate limits claims to those with date_in
		/// on or before it, and null drops that condition. Order matters: relations must exist
		/// before rows are linked, group sums must run before empty creditors are removed, and
		/// commitments must be loaded before the non-voting flags are copied. Each call returns a
		/// new data set.
		/// </summary>
		public virtual CreditorMemberDS GetMembers(Guid manprocId, DateTime? meetingDate = null)
		{
			CreditorMemberDS memberDS = new CreditorMemberDS();

			CreditorMemberRelationsHelper.CreateRelations(memberDS);

			FillCreditorMemberDS(GetCreditorQuery(), memberDS, "Contact", manprocId, meetingDate);
			FillCreditorMemberDS(GetCreditorRegistryQuery(), memberDS, "CreditorRegistry", manprocId, meetingDate);
			FillCreditorMemberDS(GetClaimWithSumQuery(), memberDS, "CreditorClaim", manprocId, meetingDate);
			FillCommitmentTable(memberDS);

			CalculateGroupSum(memberDS);
			RemoveCreditorsWithoutClaims(memberDS);
			CalculateNonVotingClaims(memberDS);

			return memberDS;
		}
	}
}
