using System;
using System.Collections.Generic;
using System.Data;
using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    /// <summary>
    /// Actions (table ActionList): the standard ones of a procedure type (no manproc_id) and the
    /// custom ones a procedure added for itself.
    /// </summary>
    class ActionListDAO
    {
        private const string COPIED_COLUMNS = "name, description, priority, deadline, recommendations, custom, deadline_desc, " +
            "skip_days, skip_months, from_date, preposition_of_time, work_days, manager_id, c_date";

        private readonly IDbConnection _conn;

        public ActionListDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>Standard actions of the procedure type.</summary>
        public List<ActionListRow> GetByProcedureId(Guid procedureId, IDbTransaction tr)
        {
            using (var cmd = _conn.CreateCommand())
            {
                cmd.CommandText = "SELECT * FROM ActionList WHERE procedure_id = @procedure_id AND manproc_id IS NULL";
                cmd.Transaction = tr;
                cmd.AddParameterWithValue("@procedure_id", DbType.Guid, procedureId);
                return DBCommandsHelper.GetAllRowsToObjectList<ActionListRow>(cmd);
            }
        }

        /// <summary>Ids of the custom actions the procedure added.</summary>
        public List<Guid> GetCopyingActions(Guid manprocId, IDbTransaction tr)
        {
            var ids = new List<Guid>();
            using (var cmd = _conn.CreateCommand())
            {
                cmd.CommandText = "SELECT action_id FROM ActionList WHERE manproc_id = @manproc_id AND custom = TRUE";
                cmd.Transaction = tr;
                cmd.AddParameterWithValue("@manproc_id", DbType.Guid, manprocId);
                using (var reader = cmd.ExecuteReader())
                    while (reader.Read())
                        ids.Add(reader.GetGuid(0));
            }
            return ids;
        }

        /// <summary>Copies a custom action to the new procedure and its procedure type; returns the new action id.</summary>
        public Guid CopyCustomActionsTo(Guid actionId, Guid newManprocId, Guid procedureId, IDbTransaction tr)
        {
            var newId = Guid.NewGuid();
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = "INSERT INTO ActionList (action_id, procedure_id, manproc_id, " + COPIED_COLUMNS + ") " +
                        "SELECT @new_action_id, @procedure_id, @manproc_id, " + COPIED_COLUMNS + " FROM ActionList WHERE action_id = @action_id";
                    cmd.Transaction = tr;
                    cmd.AddParameterWithValue("@new_action_id", DbType.Guid, newId);
                    cmd.AddParameterWithValue("@procedure_id", DbType.Guid, procedureId);
                    cmd.AddParameterWithValue("@manproc_id", DbType.Guid, newManprocId);
                    cmd.AddParameterWithValue("@action_id", DbType.Guid, actionId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании пользовательского мероприятия в другую процедуру.", ex);
            }
            return newId;
        }
    }
}
