/*
 * Reads the account ids of one manproc and copies single Account rows into another manproc, using
 * an INSERT ... SELECT on the same table. The ids returned by GetCopyingAccounts fit the
 * oldAccountId parameter of CopyAccountsTo, which returns the id it gave each copy. Both methods
 * run on the connection handed to the constructor and enlist in the optional transaction, so
 * several copies can commit or roll back together.
 */
using GARTARO.DBHelpers;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    class AccountDAO
    {
        /// <summary>
        /// Shared by both methods. The class never opens, closes or disposes it.
        /// </summary>
        IDbConnection _conn;

        public AccountDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Returns every account_id whose manproc_id equals oldManprocId, in the order the database
        /// yields them. An unknown id gives an empty list, not an error.
        /// </summary>
        public List<Guid> GetCopyingAccounts(Guid oldManprocId, IDbTransaction tr = null)
        {
            var res = new List<Guid>();

            var sbCommand = new StringBuilder();
            sbCommand.Append("SELECT account_id FROM Account ");
            sbCommand.Append("WHERE manproc_id = @old_manproc_id");

            try
            {
                using (var command = _conn.CreateCommand())
                {
                    command.CommandText = sbCommand.ToString();
                    // A null tr leaves the command outside any transaction.
                    command.Transaction = tr;

                    command.AddParameterWithValue("@old_manproc_id", DbType.Guid, oldManprocId);

                    using (var reader = command.ExecuteReader())
                        while (reader.Read())
                            res.Add(reader.GetGuid(0));
                }

                return res;
            }
            catch (Exception ex)
            {
                // Any failure, from the command or the reader, is rethrown as ApplicationException
                // with the original kept as InnerException.
                throw new ApplicationException("Произошла ошибка при получении списка учётных групп для копирования.", ex);
            }
        }

        /// <summary>
        /// Copies one Account row under a new id, replacing manproc_id and author. account_name,
        /// notes, inreport, is_main, account_group and is_show_in_accounting_summary are carried
        /// over from the source row.
        /// </summary>
        public Guid CopyAccountsTo(Guid oldAccountId, Guid newManprocId, Guid? newAuthorId, IDbTransaction tr = null)
        {
            // The id is made here, not by the database, so it can be returned without reading it
            // back.
            var newAccountId = Guid.NewGuid();

            var sbCommand = new StringBuilder();
            sbCommand.Append("INSERT INTO Account (");
            sbCommand.Append("account_id, manproc_id, account_name, notes, inreport, author, is_main, account_group, is_show_in_accounting_summary) ");
            sbCommand.Append("SELECT ");
            sbCommand.Append("@new_account_id AS account_id, @new_manproc_id AS manproc_id, account_name, notes, inreport, @new_author AS author, is_main, account_group, is_show_in_accounting_summary ");
            sbCommand.Append("FROM Account ");
            sbCommand.Append("WHERE account_id = @old_account_id");

            try
            {
                using (var command = _conn.CreateCommand())
                {
                    command.CommandText = sbCommand.ToString();
                    command.Transaction = tr;

                    command.AddParameterWithValue("@new_account_id", DbType.Guid, newAccountId);
                    command.AddParameterWithValue("@new_manproc_id", DbType.Guid, newManprocId);
                    // The author is nullable and goes through DBCommandsHelper.DbValue before it
                    // is bound, unlike the three plain Guids.
                    command.AddParameterWithValue("@new_author", DbType.Guid, DBCommandsHelper.DbValue(newAuthorId));
                    command.AddParameterWithValue("@old_account_id", DbType.Guid, oldAccountId);

                    // If no row has oldAccountId, the SELECT yields nothing and nothing is
                    // inserted, but the new id is still returned.
                    command.ExecuteNonQuery();

                    return newAccountId;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании учётной группы в новую процедуру.", ex);
            }
        }
    }
}
