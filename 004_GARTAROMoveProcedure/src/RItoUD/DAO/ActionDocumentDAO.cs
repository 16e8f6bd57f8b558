/*
 * Lists the custom action–document pairs of one procedure id and inserts new pairs into
 * ActionDocument. Both methods use the connection given to the constructor and the optional
 * transaction. A caller can therefore read pairs for one procedure and insert them under another
 * inside one transaction. Failures are rethrown as ApplicationException, and the insert's message
 * names the three ids.
 */
using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    class ActionDocumentDAO
    {
        /// <summary>
        /// Shared by both methods. The class neither opens nor closes it.
        /// </summary>
        IDbConnection _conn;

        public ActionDocumentDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Returns only rows flagged custom, fully read into a list before returning. An unknown
        /// procedure id gives an empty list.
        /// </summary>
        public IEnumerable<ActionDocumentIds> GetCustomActionDocumentsByProcedureId(Guid procedureId, IDbTransaction tr = null)
        {
            var sbCommand = new StringBuilder();
            sbCommand.AppendLine("SELECT action_id, document_id FROM ActionDocument ");
            // AppendLine ends each piece with a newline, which keeps the two clauses apart in the
            // SQL text.
            sbCommand.AppendLine("WHERE procedure_id = @procedure_id AND custom = TRUE");

            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sbCommand.ToString();
                    cmd.Transaction = tr;

                    cmd.AddParameterWithValue("@procedure_id", DbType.Guid, procedureId);

                    var res = new List<ActionDocumentIds>();

                    using (var reader = cmd.ExecuteReader())
                        while (reader.Read())
                        {
                            var item = new ActionDocumentIds();
                            // Columns are read by position, following the SELECT list: 0 is
                            // action_id and 1 is document_id. Reordering that list would swap
                            // them.
                            item.ActionId = reader.GetGuid(0);
                            item.DocumentId = reader.GetGuid(1);
                            res.Add(item);
                        }

                    return res;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении списка пользовательских мероприятий-документов по типу процедуры.", ex);
            }
        }

        /// <summary>
        /// Inserts one pair and returns an ActionDocumentIds holding the action and document ids
        /// passed in. procedureId and isCustom are stored but not returned.
        /// </summary>
        public ActionDocumentIds InsertActionDocument(Guid procedureId, Guid actionId, Guid documentId, bool isCustom, IDbTransaction tr = null)
        {
            // The result is built before the insert and is returned only if the insert succeeds.
            var ids = new ActionDocumentIds();
            ids.ActionId = actionId;
            ids.DocumentId = documentId;

            var sbCommand = new StringBuilder();
            sbCommand.AppendLine("INSERT INTO ActionDocument (action_id, document_id, procedure_id, custom) ");
            sbCommand.AppendLine("VALUES (@action_id, @document_id, @procedure_id, @custom)");

            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sbCommand.ToString();
                    cmd.Transaction = tr;

                    cmd.AddParameterWithValue("@action_id", DbType.Guid, actionId);
                    cmd.AddParameterWithValue("@document_id", DbType.Guid, documentId);
                    cmd.AddParameterWithValue("@procedure_id", DbType.Guid, procedureId);
                    cmd.AddParameterWithValue("@custom", DbType.Boolean, isCustom);

                    cmd.ExecuteNonQuery();
                }

                return ids;
            }
            catch (Exception ex)
            {
                // The message carries procedure_id, action_id and document_id in Guid's default
                // format, so the failing pair can be identified.
                var sbMessage = new StringBuilder();
                sbMessage.Append("Произошла ошибка при добавлении записи мероприятие-документ (");
                sbMessage.AppendFormat("procedure_id={0}, ", procedureId);
                sbMessage.AppendFormat("action_id={0}, ", actionId);
                sbMessage.AppendFormat("document_id={0}", documentId);
                sbMessage.AppendFormat(").");
                throw new ApplicationException(sbMessage.ToString(), ex);
            }
        }
    }
}
