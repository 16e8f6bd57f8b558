/*
 * Reads and copies rows of the MailIn table that belong to one procedure, identified by
 * manproc_id. GetIncomingMailsByManProcId loads each row into a MailInInfo through
 * GetModelFromReader, which fills only the id and link columns. CopyIncomingMailInAnotherProcedure
 * then duplicates one row inside the database with new ids and an empty reply_id, and
 * UpdateReplyId can set reply_id on the new row afterwards. Every method runs on a connection the
 * caller supplies and rethrows any failure as an ApplicationException that keeps the original as
 * its inner exception.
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
    internal class MailInDAO
    {
        /// <summary>
        /// Uses SELECT *, so every column comes back, and GetModelFromReader ignores each column it
        /// has no case for.
        /// </summary>
        public const string SELECT_MAILIN_BY_MANPROCID_COMMAND_TEXT = "SELECT * FROM MailIn WHERE manproc_id=@manproc_id";

        /// <summary>
        /// Maps the current row by column name rather than by position, so column order in the
        /// query does not matter. Names are matched by a case-sensitive string switch. A NULL
        /// column is skipped, so its property keeps its default; for example a row with NULL
        /// reply_id leaves ReplyId unset.
        /// </summary>
        private static MailInInfo GetModelFromReader(IDataReader reader)
        {
            MailInInfo info = new MailInInfo();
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
                        case "claim_id":
                            {
                                info.ClaimId = reader.GetGuid(i);
                                break;
                            }
                        case "author":
                            {
                                info.AuthorId = reader.GetGuid(i);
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
        /// Reads all rows into a list before returning, so the reader and command are already
        /// disposed when the caller enumerates the result. A procedure with no mail yields an empty
        /// list. The transaction is optional and is attached only when given, which lets the read
        /// run inside the caller's open transaction.
        /// </summary>
        public static IEnumerable<MailInInfo> GetIncomingMailsByManProcId(Guid manProcId, IDbConnection conn, IDbTransaction tr = null)
        {
            try
            {
                List<MailInInfo> res = new List<MailInInfo>();
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = SELECT_MAILIN_BY_MANPROCID_COMMAND_TEXT;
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
                throw new ApplicationException("Произошла ошибка при получении входящей корреспонденции по процедуре.", ex);
            }
        }

        /// <summary>
        /// Copies the row whose mail_id is oldId into procedure newInfo.ManProcId with one INSERT
        /// ... SELECT, so each column that is not replaced is taken from the database as stored and
        /// never passes through the model. mail_id, manproc_id, author and claim_id come from
        /// newInfo, and reply_id is written as NULL. If oldId matches no row, nothing is inserted
        /// and no error is raised.
        /// </summary>
        public static void CopyIncomingMailInAnotherProcedure(Guid oldId, MailInInfo newInfo, IDbConnection conn, IDbTransaction tr)
        {
            var sb = new StringBuilder();
            // The INSERT column list and the SELECT list are paired by position, not by the AS
            // aliases, so a column added to one list must be added at the same place in the other.
            sb.Append("INSERT INTO MailIn (");
            sb.Append("mail_id, manproc_id, mail_number, sender, document_name, ");
            sb.Append("send_date, receipt_date, author, notes, number_reply, ");
            sb.Append("reply_id, contact_id, contact_data, document_info, receive_date, ");
            sb.Append("include_report, report_string, type_reply, has_pinned_file, include_report_other_data, ");
            sb.Append("claim_id");
            sb.Append(") ");
            sb.Append("SELECT ");
            sb.Append("@new_mail_id AS mail_id, @new_manproc_id AS manproc_id, mail_number, sender, document_name, ");
            sb.Append("send_date, receipt_date, @new_author_id AS author, notes, number_reply, ");
            // reply_id is not carried over; UpdateReplyId can set it on the new row once the
            // caller knows the value.
            sb.Append("NULL AS reply_id, contact_id, contact_data, document_info, receive_date, ");
            sb.Append("include_report, report_string, type_reply, has_pinned_file, include_report_other_data, ");
            sb.Append("@new_claim_id AS claim_id ");
            sb.Append("FROM MailIn ");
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
                    cmd.AddParameterWithValue("@new_claim_id", DbType.Guid, DBCommandsHelper.DbValue(newInfo.ClaimId));
                    cmd.AddParameterWithValue("@old_mail_id", DbType.Guid, oldId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании входящей корреспонденции в другую процедуру.", ex);
            }
        }

        /// <summary>
        /// Overwrites reply_id of the row whose mail_id is info.Id. When ReplyId has no value,
        /// DBNull.Value is passed so the column becomes NULL. If no row matches, nothing changes
        /// and no error is raised.
        /// </summary>
        public static void UpdateReplyId(MailInInfo info, IDbConnection conn, IDbTransaction tr)
        {
            var sb = new StringBuilder();
            sb.Append("UPDATE MailIn SET ");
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
                throw new ApplicationException("Произошла ошибка при обновлении ответа во входящей корреспонденции.", ex);
            }
        }

    }
}
