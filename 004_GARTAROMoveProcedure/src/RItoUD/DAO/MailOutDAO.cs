/*
 * Reads, copies and relinks rows of the MailOut table that belong to one procedure.
 * GetOutcomingMailsByManProcId selects only the id and link columns and maps them into MailOutInfo
 * through GetModelFromReader. CopyMailOutInAnotherProcedure duplicates a row inside the database,
 * replacing its own id, procedure, author, registry and transaction links with values from newInfo
 * and clearing reply_id, which UpdateReplyId can set afterwards. All methods work on a connection
 * and transaction owned by the caller and wrap failures in ApplicationException, keeping the inner
 * exception.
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
    internal class MailOutDAO
    {
        /// <summary>
        /// Matches columns by name with a case-sensitive switch and skips NULLs, so a mail with no
        /// reply, registry or transaction keeps those properties at their defaults. Any column
        /// without a case is ignored.
        /// </summary>
        private static MailOutInfo GetModelFromReader(IDataReader reader)
        {
            MailOutInfo info = new MailOutInfo();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (!reader.IsDBNull(i))
                {
                    switch (reader.GetName(i))
                    {
                        case "mail_id":
                            {
                                info.Id = reader.GetGuid(i);
                                break;
                            }
                        case "manproc_id":
                            {
                                info.ManProcId = reader.GetGuid(i);
                                break;
                            }
                        case "reply_id":
                            {
                                info.ReplyId = reader.GetGuid(i);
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
                        case "mail_registry_id":
                            {
                                info.MailRegistryId = reader.GetGuid(i);
                                break;
                            }
                        case "has_pinned_file":
                            {
                                info.HasPinnedFile = reader.GetBoolean(i);
                                break;
                            }
                    }
                }
            }
            return info;
        }

        /// <summary>
        /// Unlike the other readers here, the query names its columns, and they are exactly the
        /// ones GetModelFromReader maps; a newly mapped property needs its column added to this
        /// query too. All rows are read into a list before returning, and a procedure with no
        /// outgoing mail gives an empty list. The transaction is set only when one is passed.
        /// </summary>
        public static IEnumerable<MailOutInfo> GetOutcomingMailsByManProcId(Guid manProcId, IDbConnection conn, IDbTransaction tr = null)
        {
            try
            {
                List<MailOutInfo> res = new List<MailOutInfo>();
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT mail_id, manproc_id, reply_id, transaction_id, author, mail_registry_id, has_pinned_file FROM MailOut WHERE manproc_id=@manproc_id";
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
                throw new ApplicationException("Произошла ошибка при получении исходящей корреспонденции.", ex);
            }
        }

        /// <summary>
        /// Inserts a copy of the row whose mail_id is oldId in one INSERT ... SELECT. mail_id,
        /// manproc_id, author, mail_registry_id and transaction_id come from newInfo, and reply_id
        /// is NULL. Every other column, including parent_id, original_document_id and the postal
        /// tracking and rpss fields, is copied unchanged. If oldId matches no row, nothing is
        /// inserted and no error is raised.
        /// </summary>
        public static void CopyMailOutInAnotherProcedure(Guid oldId, MailOutInfo newInfo, IDbConnection conn, IDbTransaction tr)
        {
            var sb = new StringBuilder();
            // The INSERT column list and the SELECT list must stay in the same order, because
            // values are assigned by position and the AS aliases play no part in the matching.
            sb.Append("INSERT INTO MailOut (");
            sb.Append("mail_id, manproc_id, mail_number, sender, document_name, ");
            sb.Append("send_date, response_waiting_date, receipt_date, sender_address, original_document_id, is_list, ");
            sb.Append("parent_id, author, notes, is_return, type_request, ");
            sb.Append("reply_id, contact_id, contact_data, document_info, delivery_date, ");
            sb.Append("reply_date, remember_date, mail_registry_id, post_track_number, transaction_id, ");
            sb.Append("include_report, report_string, russian_post_id, russian_post_shipment_amount, weight, ");
            sb.Append("declared_amount, type_envelope, has_pinned_file, measure_report_type, include_report_other_data, ");
            sb.Append("russian_post_comment, rpss_id, rpss_status, rpss_last_update, rpss_created, rpss_api_sended");
            sb.Append(") ");
            sb.Append("SELECT ");
            sb.Append("@new_mail_id AS mail_id, @new_manproc_id AS manproc_id, mail_number, sender, document_name, ");
            sb.Append("send_date, response_waiting_date, receipt_date, sender_address, original_document_id, is_list, ");
            sb.Append("parent_id, @new_author_id AS author, notes, is_return, type_request, ");
            sb.Append("NULL AS reply_id, contact_id, contact_data, document_info, delivery_date, ");
            // The registry and transaction links are not read from the old row. For example, a
            // mail linked to registry R in the source ends up pointing at whatever id
            // newInfo.MailRegistryId holds, not at R, or at NULL if that gives no id.
            sb.Append("reply_date, remember_date, @new_mail_registry_id AS mail_registry_id, post_track_number, @transaction_id AS transaction_id, ");
            sb.Append("include_report, report_string, russian_post_id, russian_post_shipment_amount, weight, ");
            sb.Append("declared_amount, type_envelope, has_pinned_file, measure_report_type, include_report_other_data, ");
            sb.Append("russian_post_comment, rpss_id, rpss_status, rpss_last_update, rpss_created, rpss_api_sended ");
            sb.Append("FROM MailOut ");
            sb.Append("WHERE mail_id = @old_mail_id");
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    cmd.AddParameterWithValue("@new_mail_id", DbType.Guid, newInfo.Id);
                    cmd.AddParameterWithValue("@new_manproc_id", DbType.Guid, newInfo.ManProcId);
                    cmd.AddParameterWithValue("@new_author_id", DbType.Guid, DBCommandsHelper.DbValue(newInfo.AuthorId));
                    cmd.AddParameterWithValue("@new_mail_registry_id", DbType.Guid, DBCommandsHelper.DbValue(newInfo.MailRegistryId));
                    cmd.AddParameterWithValue("@transaction_id", DbType.Guid, DBCommandsHelper.DbValue(newInfo.TransactionId));
                    cmd.AddParameterWithValue("@old_mail_id", DbType.Guid, oldId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании исходящей корреспонденции в другую процедуру.", ex);
            }
        }

        /// <summary>
        /// Sets reply_id of the row whose mail_id is info.Id. When ReplyId has no value,
        /// DBNull.Value is written so the column becomes NULL. If no row matches, nothing changes
        /// and no error is raised.
        /// </summary>
        public static void UpdateReplyId(MailOutInfo info, IDbConnection conn, IDbTransaction tr)
        {
            var sb = new StringBuilder();
            sb.Append("UPDATE MailOut SET ");
            sb.Append("reply_id = @reply_id ");
            sb.Append("WHERE mail_id = @mail_id");
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = tr;
                    if (info.ReplyId.HasValue)
                    {
                        cmd.AddParameterWithValue("@reply_id", DbType.Guid, info.ReplyId);
                    }
                    else
                    {
                        cmd.AddParameterWithValue("@reply_id", DbType.Guid, DBNull.Value);
                    }
                    cmd.AddParameterWithValue("@mail_id", DbType.Guid, info.Id);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при обновлении ответа в исходящей корреспонденции.", ex);
            }
        }
    }
}
