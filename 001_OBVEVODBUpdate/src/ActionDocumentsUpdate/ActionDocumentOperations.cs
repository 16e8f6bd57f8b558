/*
 * Static helpers that read and delete ActionDocument links between a procedure type, an action and
 * a document, working inside a connection and transaction supplied by the caller. Each method
 * builds a parameterized command. The two readers fill a new ActionDocumentDS through an adapter
 * mapped to ActionDocument; the third runs a DELETE. Any failure is rethrown as BOException.
 */
using System;
using System.Data;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.ActionDocumentsUpdate
{
    public static class ActionDocumentOperations
    {
        /// <summary>
        /// Returns all links of one document, with the procedure, action and document names joined
        /// in under prefixed aliases. The joins are inner, so a link comes back only when its
        /// procedure, its action within that same procedure, and its document all exist. Otherwise
        /// the table is empty.
        /// </summary>
        public static ActionDocumentDS GetByDocumentId(IDbConnection conn, IDbTransaction updateDbTrans, Guid documentId)
        {
            // The action is matched on both action_id and procedure_id, so an action id that
            // exists only under another procedure does not join.
            const string commandText = @"
				SELECT 
				AD.procedure_id, AD.action_id, AD.document_id, AD.custom,
				P.name AS p_name, P.shortname AS p_shortname,
				A.name AS a_name, A.priority AS a_priority,
                D.name AS d_name, D.custom As is_custom, D.type As doctype 
                FROM ActionDocument AS AD, ProcedureList AS P, ActionList AS A, Document AS D 
                WHERE AD.document_id=@document_id AND P.procedure_id = AD.procedure_id 
                AND A.action_id = AD.action_id AND A.procedure_id = AD.procedure_id 
                AND D.document_id = AD.document_id";

            try
            {
                using (IDbCommand selectCommand = conn.CreateCommand())
                {
                    selectCommand.CommandText = commandText;
                    selectCommand.Transaction = updateDbTrans;
                    selectCommand.AddWithValue("@document_id", documentId);

                    var adapter = DBUpdateFactory.GetAdapter(conn);
                    adapter.TableMappings.Add("Table", "ActionDocument");
                    adapter.SelectCommand = selectCommand;
                    var dsResult = new ActionDocumentDS();
                    adapter.Fill(dsResult);

                    return dsResult;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении мероприятия", ex);
            }
        }
        
        /// <summary>
        /// The argument order is document, action, procedure. Delete takes document, procedure,
        /// action, and since all three are Guid, swapping them compiles and silently queries the
        /// wrong link. Only the ActionDocument columns are returned, with no names.
        /// </summary>
        public static ActionDocumentDS GetByDocumentAndActionAndProcedure(IDbConnection conn, IDbTransaction updateTrans, Guid documentId, Guid actionId, Guid procedureId)
        {
            const string commandText = @"
                SELECT 
                AD.procedure_id, AD.action_id, AD.document_id, AD.custom 
                FROM ActionDocument AS AD 
                WHERE AD.procedure_id=@procedure_id AND AD.document_id=@document_id 
                AND AD.action_id = @action_id";

            try
            {
                using (IDbCommand selectCommand = conn.CreateCommand())
                {
                    selectCommand.CommandText = commandText;
                    selectCommand.Transaction = updateTrans;
                    // Parameters are added in the order they appear in the SQL text, which keeps
                    // the binding correct for providers that bind by position.
                    selectCommand.AddWithValue("@procedure_id", procedureId);
                    selectCommand.AddWithValue("@document_id", documentId);
                    selectCommand.AddWithValue("@action_id", actionId);

                    var adapter = DBUpdateFactory.GetAdapter(conn);
                    adapter.TableMappings.Add("Table", "ActionDocument");
                    adapter.SelectCommand = selectCommand;
                    var dsResult = new ActionDocumentDS();
                    adapter.Fill(dsResult);

                    return dsResult;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении мероприятия по идентификаторам типа процедуры, документа и мероприятия", ex);
            }
        }

        /// <summary>
        /// Deletes the single link identified by all three ids. If no row matches, nothing is
        /// removed and no error is raised.
        /// </summary>
        public static void Delete(IDbConnection conn, IDbTransaction updateTrans, Guid documentId, Guid procedureId, Guid actionId)
        {
            const string commandText = "DELETE FROM ActionDocument WHERE procedure_id = @procedure_id AND action_id = @action_id AND document_id = @document_id";

            try
            {
                using (IDbCommand selectCommand = conn.CreateCommand())
                {
                    selectCommand.CommandText = commandText;
                    selectCommand.Transaction = updateTrans;
                    // As in the reader above, parameters follow the SQL text order: procedure,
                    // action, document.
                    selectCommand.AddWithValue("@procedure_id", procedureId);
                    selectCommand.AddWithValue("@action_id", actionId);
                    selectCommand.AddWithValue("@document_id", documentId);

                    // The affected-row count is ignored. Callers cannot tell from this method
                    // whether a row was actually deleted.
                    selectCommand.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new BOException("Произошла ошибка при удалении меропрития", e);
            }
        }
    }
}
