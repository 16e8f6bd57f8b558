/*
 * Builds the SQL commands for the ItemListCreditorClaim link table, which pairs claims with items
 * by claim_id and item_id. The commands cover reads that join in claim details, a count,
 * single-pair inserts and deletes, bulk deletes by either key, and a sum of payments from the
 * claim history. Each property calls CreateDbCommand on every read, and the parameters named in
 * its text are not added here.
 */
using System.Data;
using OBVEVO.Data.DAO;

namespace GARTARO.Data.CS.ItemListCreditorClaim.DAO
{
	public class ItemListCreditorClaimDAO : BaseDAO
	{

		/// <summary>
		/// Left joins keep every link row for the item even when its claim, registry or creditor is
		/// missing, and those joined columns then come back null. The queue value is taken from the
		/// registry, not from the claim.
		/// </summary>
		public IDbCommand SelectAllWithInfoByitemId
		{
			get
			{
				return CreateDbCommand("SELECT ILCC.*, CR.queue AS claim_queue, C.name AS claim_creditor_name, CC.commitment AS claim_commitment, CC.claim_sum AS claim_sum, CC.claim_date AS claim_date "
				+ "FROM((ItemListCreditorClaim AS ILCC "
				+ "LEFT JOIN CreditorClaim AS CC ON CC.claim_id = ILCC.claim_id) "
				+ "LEFT JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id) "
				+ "LEFT JOIN Creditor C ON CR.contact_id = C.contact_id "
				+ "WHERE ILCC.item_id = @item_id");
			}
		}

		public IDbCommand SelectAllByClaimIdCommand
		{
			get
			{
				return
					CreateDbCommand("SELECT * FROM ItemListCreditorClaim WHERE claim_id = @claim_id");
			}
		}
		/// <summary>
		/// COUNT(*) yields 0, not null, when the claim has no linked items.
		/// </summary>
		public IDbCommand CountByClaimId
		{
			get
			{
				return
					CreateDbCommand("SELECT COUNT(*) FROM ItemListCreditorClaim WHERE claim_id = @claim_id");
			}

		}
		public IDbCommand InsertByClaimIdAndItemIdCommand
		{
			get { return CreateDbCommand("INSERT INTO ItemListCreditorClaim (claim_id, item_id) VALUES (@claim_id, @item_id)"); }
		}

		public IDbCommand DeleteByClaimIdAndItemIdCommand
		{
			get { return CreateDbCommand("DELETE FROM ItemListCreditorClaim WHERE claim_id = @claim_id AND item_id = @item_id"); }
		}

		/// <summary>
		/// Removes every link for one claim, whatever the item; the next property does the same by
		/// item across all claims.
		/// </summary>
		public IDbCommand DeleteAllByClaimIdCommand
		{
			get { return CreateDbCommand("DELETE FROM ItemListCreditorClaim WHERE claim_id = @claim_id"); }
		}

		public IDbCommand DeleteAllByItemIdCommand
		{
			get { return CreateDbCommand("DELETE FROM ItemListCreditorClaim WHERE item_id = @item_id"); }
		}
        /// <summary>
        /// Reads CreditorClaimHistory, not the link table. SUM returns null rather than 0 when the
        /// claim has no history rows, so a caller reading the scalar gets DBNull in that case.
        /// </summary>
        public IDbCommand GetSumHistbyClaimIdCommand
        {
            get
            {
                return
                    CreateDbCommand(
                        "SELECT SUM(sum_paid) FROM CreditorClaimHistory WHERE claim_id =@claim_id");
            }
        }

        /// <summary>
        /// Maps the adapter's default source name "Table" to TABLE_NAME, so a fill writes into that
        /// table rather than one called "Table".
        /// </summary>
        public ItemListCreditorClaimDAO(IDbConnection conn) : base(ref conn)
		{
			oleDBDA.TableMappings.Add("Table", TABLE_NAME);
		}
	}
}
