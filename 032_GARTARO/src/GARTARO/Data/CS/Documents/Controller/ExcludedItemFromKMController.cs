/*
 * Loads the rows of one procedure that are marked as excluded from two sources: item list rows
 * with their group name and custom flag, and debtor-debt rows. Both methods take the same steps on
 * the shared connection. Each opens a read-committed transaction, points the DAO's data adapter at
 * a parameterised select, fills a typed dataset and commits. On any failure each rolls back and
 * rethrows the error wrapped in ApplicationException.
 */
using OBVEVO.Data;
using OBVEVO.Data.DAO;
using System;
using System.Data;

namespace GARTARO.Data.CS.Documents.Controller
{
	public class ExcludedItemFromKMController
	{
		private IDbConnection conn;
		private string sqlString;

        /// <summary>
        /// The connection must already be open, since BeginTransaction needs it; this class neither
        /// opens nor closes it.
        /// </summary>
        public ExcludedItemFromKMController(IDbConnection conn)
        {
            this.conn = conn;
        }

        public ItemListDS GetExcludedListFromKM(Guid manproc_id)
        {
            ItemListDS ilds = new ItemListDS();
            IDbTransaction trans = null;
            // Selects item rows of the procedure whose item_exclude flag is true, adds the group
            // name and iscustom through per-row subqueries on ItemGroup, and orders the result by
            // item_number.
            sqlString = "SELECT * FROM (SELECT IL.item_id, IL.manproc_id, IL.group_id, (select name from ItemGroup where group_id = IL.group_id) AS g_name, (select iscustom from ItemGroup where group_id = IL.group_id) AS g_iscustom, IL.item_number, IL.name, IL.price_balance, IL.json, IL.is_personal, IL.price_manager, IL.report_string, IL.owned_by_mortgagee, IL.owned_by_reason, IL.owned_by_price, IL.reason_for_exclusion, IL.made_year, IL.quantity FROM ItemList as IL WHERE IL.manproc_id = @manproc_id AND IL.item_exclude) sub ORDER BY sub.item_number";
            try
            {
                trans = conn.BeginTransaction(IsolationLevel.ReadCommitted);
                ItemListDAO itemlistDAO = new ItemListDAO(ref conn);
                itemlistDAO.trans = trans;
                itemlistDAO.oleDBDA.SelectCommand = conn.CreateCommand();
                itemlistDAO.oleDBDA.SelectCommand.CommandText = sqlString;
                itemlistDAO.oleDBDA.SelectCommand.Transaction = trans;
                // The procedure id is bound as a Guid parameter rather than written into the SQL
                // text.
                itemlistDAO.oleDBDA.SelectCommand.AddParameterWithValue("@manproc_id", manproc_id, DbType.Guid);
                itemlistDAO.oleDBDA.Fill(ilds);

                trans.Commit();
                return ilds;
            }
            catch (Exception ex)
            {
                // trans is still null only when BeginTransaction itself failed, so there is
                // nothing to roll back.
                if (trans != null)
                    trans.Rollback();
                throw new ApplicationException("Произошла ошибка при загрузке ссписка исключенных объектов из конкурсной массы.", ex);
            }
        }

        public DeptorsDebtDS GetExcludedItemFromKM(Guid manproc_id)
        {
            DeptorsDebtDS dds = new DeptorsDebtDS();
            IDbTransaction trans = null;
            // Same steps as the item list query, but returns whole DeptorsDebt rows with
            // item_exclude set, with no ORDER BY.
            sqlString = "SELECT * FROM DeptorsDebt WHERE manproc_id=@manproc_id AND item_exclude";
            try
            {
                trans = conn.BeginTransaction(IsolationLevel.ReadCommitted);
                DeptorsDebtDAO ddDAO = new DeptorsDebtDAO(ref conn);
                ddDAO.trans = trans;
                ddDAO.oleDBDA.SelectCommand = conn.CreateCommand();
                ddDAO.oleDBDA.SelectCommand.CommandText = sqlString;
                ddDAO.oleDBDA.SelectCommand.Transaction = trans;
                ddDAO.oleDBDA.SelectCommand.AddParameterWithValue("@manproc_id", manproc_id, DbType.Guid);
                ddDAO.oleDBDA.Fill(dds);

                trans.Commit();
                return dds;
            }
            catch (Exception ex)
            {
                if (trans != null)
                    trans.Rollback();
                throw new ApplicationException("Произошла ошибка при загрузке ссписка исключенных объектов из конкурсной массы.", ex);
            }
        }
    }
}
