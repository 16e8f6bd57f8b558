/*
 * Reads and copies rows of the MailRegistry table, keyed by registry_id, that belong to one
 * procedure. GetMailRegistryByManProcId maps each row through GetModelFromReader into a
 * MailRegistryInfo holding the id, procedure, transaction and author links.
 * CopyMailRegistryInAnotherProcedure then inserts a duplicate with new values for those four
 * links. The new registry id is what an outgoing mail copy can take as newInfo.MailRegistryId.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.MoveProcedure.Models;
using GARTARO.DBHelpers;
using static GARTARO.DBHelpers.DBCommandsHelper;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    internal class MailRegistryDAO
    {
        /// <summary>
        /// The key column here is registry_id, not mail_id as in the mail tables. Columns are
        /// matched by name, and NULL or unmapped columns are skipped, leaving the defaults in
        /// place.
        /// </summary>
        private static MailRegistryInfo GetModelFromReader(IDataReader reader)
        {
            MailRegistryInfo info = new MailRegistryInfo();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (!reader.IsDBNull(i))
                {
                    switch (reader.GetName(i))
                    {
                        case "registry_id":
                            {
                                info.Id = reader.GetGuid(i);
                                break;
                            }
                        case "manproc_id":
                            {
                                info.ManProcId = reader.GetGuid(i);
                                break;
                            }
                        case "transaction_id":
                            {
                                info.TransactionId = reader.GetGuid(i);
                                break;
                            }
                        case "author":
                            {
                                info.AuthorId = reader.GetGuid(i);
                                break;
                            }
                    }
                }
            }
            return info;
        }

        /// <summary>
        /// Uses SELECT * and keeps only the mapped columns. All rows are read into a list before
        /// returning, and a procedure with no registries gives an empty list. The transaction is
        /// attached only if one is given.
        /// </summary>
        public static IEnumerable<MailRegistryInfo> GetMailRegistryByManProcId(Guid manProcId, IDbConnection conn, IDbTransaction tr = null)
        {
            try
            {
                List<MailRegistryInfo> res = new List<MailRegistryInfo>();
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT * FROM MailRegistry WHERE manproc_id=@manproc_id";
                    if (tr != null)
                    {
                        cmd.Transaction = tr;
                    }
                    cmd.AddParameterWithValue("@manproc_id", DbType.Guid, manProcId);
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            res.Add(GetModelFromReader(reader));
                        }
                    }
                }
                return res;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении почтового реестра по процедуре.", ex);
            }
        }

        /// <summary>
        /// Copies registry row oldMailRegistryId with INSERT ... SELECT, replacing registry_id,
        /// transaction_id, manproc_id and author from newInfo. mail_count, the registry number, the
        /// postal batch data and the rest are copied as stored, with no recount of the mail linked
        /// to the new registry. If the id is unknown, nothing is inserted and no error is raised.
        /// </summary>
        public static void CopyMailRegistryInAnotherProcedure(Guid oldMailRegistryId, MailRegistryInfo newInfo, IDbConnection conn, IDbTransaction tr)
        {
            var sb = new StringBuilder();
            // Both column lists pair up by position, so keep them in the same order when adding a
            // column.
            sb.Append("INSERT INTO MailRegistry (");
            sb.Append("registry_id, registry_name, registry_number, send_date, mail_count, ");
            sb.Append("notes, transaction_id, manproc_id, author, post_track_number, ");
            sb.Append("russian_post_id, russian_post_batch_amount, russian_post_batch_name, type_notification, type_payment, ");
            sb.Append("type_envelope, postoffice_code, postoffice_address, no_return, mail_type");
            sb.Append(") ");
            sb.Append("SELECT ");
            sb.Append("@new_registry_id AS registry_id, registry_name, registry_number, send_date, mail_count, ");
            sb.Append("notes, @new_transaction_id AS transaction_id, @new_manproc_id AS manproc_id, @new_author_id AS author, post_track_number, ");
            sb.Append("russian_post_id, russian_post_batch_amount, russian_post_batch_name, type_notification, type_payment, ");
            sb.Append("type_envelope, postoffice_code, postoffice_address, no_return, mail_type ");
            sb.Append("FROM MailRegistry ");
            sb.Append("WHERE registry_id = @old_registry_id");
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    cmd.AddParameterWithValue("@new_registry_id", DbType.Guid, newInfo.Id);
                    cmd.AddParameterWithValue("@new_transaction_id", DbType.Guid, DBCommandsHelper.DbValue(newInfo.TransactionId));
                    cmd.AddParameterWithValue("@new_manproc_id", DbType.Guid, newInfo.ManProcId);
                    cmd.AddParameterWithValue("@new_author_id", DbType.Guid, DBCommandsHelper.DbValue(newInfo.AuthorId));
                    cmd.AddParameterWithValue("@old_registry_id", DbType.Guid, oldMailRegistryId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании почтового реестра в другую процедуру.", ex);
            }
        }
    }
}
