/*
 * Reads and copies rows of the MailOther table that belong to one procedure.
 * GetMailOthersByManProcId turns each row into a MailOtherInfo through GetModelFromReader, and
 * CopyMailOtherInAnotherProcedure duplicates a single row into another procedure with a new
 * mail_id, manproc_id and author. Failures are rethrown as ApplicationException with the original
 * as inner exception.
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
    internal class MailOtherDAO
    {
        /// <summary>
        /// SELECT * returns every column; only the ones GetModelFromReader has a case for reach the
        /// model.
        /// </summary>
        public const string SELECT_MAILOTHER_BY_MANPROCID_COMMAND_TEXT = "SELECT * FROM MailOther WHERE manproc_id=@manproc_id";

        /// <summary>
        /// Fills the model by column name and skips NULLs, so those properties stay at their
        /// defaults. document_type goes through Convert.ToInt32 on the raw value, so any numeric
        /// type the provider returns, such as a 16-bit integer or a decimal, ends up as int. A
        /// value outside the int range throws OverflowException, which the caller's catch wraps.
        /// </summary>
        private static MailOtherInfo GetModelFromReader(IDataReader reader)
        {
            MailOtherInfo info = new MailOtherInfo();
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
                        case "document_type":
                            {
                                info.DocumentType = Convert.ToInt32(reader.GetValue(i));
                                break;
                            }
                    }
                }
            }
            return info;
        }

        /// <summary>
        /// Reads all rows into a list before returning, so nothing stays open for the caller, and a
        /// procedure with no rows gives an empty list. The transaction is attached only when one is
        /// passed.
        /// </summary>
        public static IEnumerable<MailOtherInfo> GetMailOthersByManProcId(Guid manProcId, IDbConnection conn, IDbTransaction tr = null)
        {
            try
            {
                List<MailOtherInfo> res = new List<MailOtherInfo>();
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = SELECT_MAILOTHER_BY_MANPROCID_COMMAND_TEXT;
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
                throw new ApplicationException("Произошла ошибка при получении договоров, приказов, прочего по процедуре.", ex);
            }
        }

        /// <summary>
        /// Copies the row whose mail_id is oldMailId with one INSERT ... SELECT. mail_id,
        /// manproc_id and author are replaced from newInfo, and every other listed column,
        /// including summ and original_document_id, is copied unchanged by the database. Unlike the
        /// incoming and outgoing mail copies, there is no reply_id to clear. If oldMailId matches
        /// no row, nothing is inserted and no error is raised.
        /// </summary>
        public static void CopyMailOtherInAnotherProcedure(Guid oldMailId, MailOtherInfo newInfo, IDbConnection conn, IDbTransaction tr)
        {
            var sb = new StringBuilder();
            // Columns pair up by position between the INSERT list and the SELECT list, so both
            // lists must change together.
            sb.Append("INSERT INTO MailOther (");
            sb.Append("mail_id, manproc_id, mail_number, document_name, send_date, ");
            sb.Append("document_type, summ, original_document_id, contact_name, author, ");
            sb.Append("notes, has_pinned_file) ");
            sb.Append("SELECT ");
            sb.Append("@new_mail_id AS mail_id, @new_manproc_id AS manproc_id, mail_number, document_name, send_date, ");
            sb.Append("document_type, summ, original_document_id, contact_name, @new_author_id AS author, ");
            sb.Append("notes, has_pinned_file ");
            sb.Append("FROM MailOther ");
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
                    cmd.AddParameterWithValue("@old_mail_id", DbType.Guid, oldMailId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании договоров, приказов, прочего в другую процедуру.", ex);
            }
        }

    }
}
