/*
 * Reads the AccountTransaction rows of one manproc, copies single rows under new ids and rewrites
 * their link columns. GetAccountTransactionListByManprocId maps each row into an
 * AccountTransactionInfo. A caller can then give that model new Id, AccountId, MergeId and
 * AuthorId values and pass it with the old id to CopyAccountTransactionInAnotherProcedure. Later
 * it can set the four link ids and call UpdateLinked. All methods are static and take the
 * connection and transaction per call. The only shared state is the insert text cached in a static
 * field on the first copy.
 */
using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    class AccountTransactionDAO
    {
        /// <summary>
        /// Transactions are found through the Account they belong to, not by a column of their own.
        /// A transaction whose account_id has no Account row is therefore not returned.
        /// </summary>
        public const string SELECT_ACCOUNTTRANSACTION_BY_MANPROCID_COMMAND_TEXT =
            "SELECT act.* FROM AccountTransaction AS act " +
            "INNER JOIN Account AS acc ON acc.account_id = act.account_id " +
            "WHERE acc.manproc_id=@manproc_id";

        /// <summary>
        /// Stays null until the first CopyAccountTransactionInAnotherProcedure call builds it. That
        /// text is reused by every later call for the life of the process.
        /// </summary>
        private static string INSERT_ACCOUNTTRANSACTION_TEXT = null;

        /// <summary>
        /// Fills only the nine listed fields, matched by column name, so the column order of act.*
        /// does not matter. Other columns are ignored, and each NULL column leaves its property at
        /// its default.
        /// </summary>
        private static AccountTransactionInfo GetModelFromReader(IDataReader reader)
        {
            AccountTransactionInfo result = new AccountTransactionInfo();

            for (int i = 0; i < reader.FieldCount; i++)
            {
                // Skipping NULLs keeps GetGuid and GetBoolean from being called on a null value,
                // which would throw.
                if (reader.IsDBNull(i))
                    continue;

                switch (reader.GetName(i))
                {
                    case "transaction_id":
                        result.Id = reader.GetGuid(i);
                        break;

                    case "account_id":
                        result.AccountId = reader.GetGuid(i);
                        break;

                    case "merge_id":
                        result.MergeId = reader.GetGuid(i);
                        break;

                    case "author":
                        result.AuthorId = reader.GetGuid(i);
                        break;

                    case "cur_claim_id":
                        result.ClaimId = reader.GetGuid(i);
                        break;

                    case "sale_item_id":
                        result.SaleItemId = reader.GetGuid(i);
                        break;

                    case "sale_debtor_debt_id":
                        result.SaleDebtorDebtId = reader.GetGuid(i);
                        break;

                    case "debtor_debt_id":
                        result.DebtorDebtId = reader.GetGuid(i);
                        break;

                    case "has_pinned_file":
                        result.HasPinnedFile = reader.GetBoolean(i);
                        break;
                }
            }

            return result;
        }

        /// <summary>
        /// Returns a fully read list, so the reader is disposed before the caller runs further
        /// commands on the same connection.
        /// </summary>
        public static IEnumerable<AccountTransactionInfo> GetAccountTransactionListByManprocId(Guid manProcId, IDbConnection conn, IDbTransaction tr = null)
        {
            try
            {
                var res = new List<AccountTransactionInfo>();

                using (var command = conn.CreateCommand())
                {
                    command.CommandText = SELECT_ACCOUNTTRANSACTION_BY_MANPROCID_COMMAND_TEXT;

                    // Unlike the other methods here, the transaction is assigned only when one is
                    // given.
                    if (tr != null)
                        command.Transaction = tr;

                    command.AddParameterWithValue("@manproc_id", DbType.Guid, manProcId);

                    using (var reader = command.ExecuteReader())
                        while (reader.Read())
                            res.Add(GetModelFromReader(reader));
                }

                return res;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении денежных операций по процедуре.", ex);
            }
        }

        /// <summary>
        /// Inserts a copy of the row whose transaction_id is oldId. The four ids come from info,
        /// and every other column except fedresurs_message_num is copied from the source row.
        /// </summary>
        public static void CopyAccountTransactionInAnotherProcedure(Guid oldId, AccountTransactionInfo info, IDbConnection conn, IDbTransaction tr)
        {
            if (INSERT_ACCOUNTTRANSACTION_TEXT == null)
            {
                // The first four are written from parameters. fedresurs_message_num is left out of
                // both lists, so the copy gets whatever the table supplies when no value is given.
                var excludeColumns = new[]
                {
                    "transaction_id",
                    "account_id",
                    "merge_id",
                    "author",
                    "fedresurs_message_num"
                };

                // The column list is read only once, from the connection of the first call, and
                // later calls reuse it.
                var insertColumns = DBCommandsHelper.GetTableColumns(conn, "AccountTransaction")
                    .Select(c => c.ColumnName)
                    .Where(c => !excludeColumns.Contains(c))
                    .OrderBy(c => c);

                // The same sorted text fills both the insert list and the select list, so each
                // value lands in the column of the same name. For example, columns b and a yield
                // "a,\r\n  b" in both places.
                var columnsString = string.Join(",\r\n  ", insertColumns);

                INSERT_ACCOUNTTRANSACTION_TEXT = $@"
INSERT INTO AccountTransaction (
  transaction_id,
  account_id,
  merge_id,
  author,
  {columnsString}
)
SELECT 
  @new_transaction_id AS transaction_id,
  @new_account_id AS account_id,
  @new_merge_id AS merge_id,
  @new_author_id AS author,
  {columnsString}
FROM AccountTransaction
WHERE transaction_id = @old_transaction_id";
            }

            var sqlCommand = INSERT_ACCOUNTTRANSACTION_TEXT;

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sqlCommand;
                    cmd.Transaction = tr;

                    // info.Id, not oldId, becomes the copy's transaction_id; oldId only picks the
                    // source row.
                    cmd.AddParameterWithValue("@new_transaction_id", DbType.Guid, info.Id);
                    cmd.AddParameterWithValue("@new_account_id", DbType.Guid, info.AccountId);
                    // MergeId and AuthorId are nullable and go through DBCommandsHelper.DbValue,
                    // while Id and AccountId are bound directly.
                    cmd.AddParameterWithValue("@new_merge_id", DbType.Guid, DBCommandsHelper.DbValue(info.MergeId));
                    cmd.AddParameterWithValue("@new_author_id", DbType.Guid, DBCommandsHelper.DbValue(info.AuthorId));
                    cmd.AddParameterWithValue("@old_transaction_id", DbType.Guid, oldId);

                    // An oldId that matches no row inserts nothing and raises no error.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании денежной операции в другую процедуру.", ex);
            }
        }


        /// <summary>
        /// Overwrites all four link columns of the row whose transaction_id is info.Id. Each
        /// nullable property goes through DBCommandsHelper.DbValue, so whatever value that gives
        /// replaces the stored link even when the property was never set.
        /// </summary>
        public static void UpdateLinked(AccountTransactionInfo info, IDbConnection conn, IDbTransaction tr)
        {
            var sqlCommand = new StringBuilder();
            sqlCommand.Append("UPDATE AccountTransaction SET ");
            sqlCommand.Append("cur_claim_id=@cur_claim_id, sale_item_id=@sale_item_id, sale_debtor_debt_id=@sale_debtor_debt_id, debtor_debt_id=@debtor_debt_id ");
            sqlCommand.Append("WHERE transaction_id=@transaction_id");

            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sqlCommand.ToString();
                    cmd.Transaction = tr;

                    cmd.AddParameterWithValue("@cur_claim_id", DbType.Guid, DBCommandsHelper.DbValue(info.ClaimId));
                    cmd.AddParameterWithValue("@sale_item_id", DbType.Guid, DBCommandsHelper.DbValue(info.SaleItemId));
                    cmd.AddParameterWithValue("@sale_debtor_debt_id", DbType.Guid, DBCommandsHelper.DbValue(info.SaleDebtorDebtId));
                    // DebtorDebtId is filled by GetModelFromReader from the debtor_debt_id column,
                    // so a model read there keeps its stored link.
                    cmd.AddParameterWithValue("@debtor_debt_id", DbType.Guid, DBCommandsHelper.DbValue(info.DebtorDebtId));
                    cmd.AddParameterWithValue("@transaction_id", DbType.Guid, info.Id);

                    // If no row matches info.Id, nothing changes and no error is raised.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при обновлении связей денежной операции.", ex);
            }
        }

    }
}
