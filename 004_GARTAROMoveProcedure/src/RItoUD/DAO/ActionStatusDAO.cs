using System;
using System.Collections.Generic;
using System.Data;
using GARTARO.DBHelpers;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    /// <summary>
    /// States of a procedure's actions (table ActionStatus: done, dates, document body, hidden).
    /// </summary>
    class ActionStatusDAO
    {
        private const string COPIED_COLUMNS = "document_body, done_action, done_date, planned_date, deadline_modified, is_hided";

        private readonly IDbConnection _conn;

        public ActionStatusDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>A not-done state for each standard action of the procedure type, in the new procedure.</summary>
        public void InsertByActionListAndProcedureId(Guid procedureId, Guid manprocId, IDbTransaction tr)
        {
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = "INSERT INTO ActionStatus (manproc_id, action_id, done_action, is_hided) " +
                        "SELECT @manproc_id, action_id, FALSE, FALSE FROM ActionList WHERE procedure_id = @procedure_id AND manproc_id IS NULL";
                    cmd.Transaction = tr;
                    cmd.AddParameterWithValue("@manproc_id", DbType.Guid, manprocId);
                    cmd.AddParameterWithValue("@procedure_id", DbType.Guid, procedureId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при создании статусов мероприятий процедуры.", ex);
            }
        }

        /// <summary>Ids of the actions that have a state in the procedure.</summary>
        public List<Guid> GetCopyingActions(Guid manprocId, IDbTransaction tr)
        {
            var ids = new List<Guid>();
            using (var cmd = _conn.CreateCommand())
            {
                cmd.CommandText = "SELECT action_id FROM ActionStatus WHERE manproc_id = @manproc_id";
                cmd.Transaction = tr;
                cmd.AddParameterWithValue("@manproc_id", DbType.Guid, manprocId);
                using (var reader = cmd.ExecuteReader())
                    while (reader.Read())
                        ids.Add(reader.GetGuid(0));
            }
            return ids;
        }

        /// <summary>Copies the state of a custom action to its copy in the new procedure.</summary>
        public void CopyCustomActionsTo(Guid actionId, Guid newActionId, Guid newManprocId, IDbTransaction tr)
        {
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = "INSERT INTO ActionStatus (manproc_id, action_id, " + COPIED_COLUMNS + ") " +
                        "SELECT @manproc_id, @new_action_id, " + COPIED_COLUMNS + " FROM ActionStatus WHERE action_id = @action_id";
                    cmd.Transaction = tr;
                    cmd.AddParameterWithValue("@manproc_id", DbType.Guid, newManprocId);
                    cmd.AddParameterWithValue("@new_action_id", DbType.Guid, newActionId);
                    cmd.AddParameterWithValue("@action_id", DbType.Guid, actionId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании статуса пользовательского мероприятия в другую процедуру.", ex);
            }
        }
    }
}
