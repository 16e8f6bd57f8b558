/*
 * Reads and writes the control-person columns of a DataExchange row keyed by manproc_id, using a
 * connection supplied by the caller. The read method collects task id, hash and load date into a
 * ControlPersonTaskDataDB. Each of the three public Update methods runs an UPDATE first, and if no
 * rows are affected it falls through to the matching private Insert, so the row is created on the
 * first save. DeleteMimelioTaskData sets the three columns to NULL but keeps the row itself. Every
 * method builds its SQL in a StringBuilder, binds values as parameters and wraps any failure in an
 * ApplicationException that carries the original as its inner exception.
 */
using System;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using GARTARO.Subsidiary.Data.Models;

namespace GARTARO.Subsidiary.Data.DAO
{
    public class DataExchangeDAO
    {
        /// <summary>
        /// Every command in this class is created from this connection. The class never opens,
        /// closes or disposes it, so the caller controls its state and lifetime.
        /// </summary>
        private readonly IDbConnection _conn;

        public DataExchangeDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Always returns an object, even when no row matches; in that case its fields keep
        /// whatever the model sets them to. If several rows match, each row overwrites the values
        /// from the one before, so the last row read wins.
        /// </summary>
        public ControlPersonTaskDataDB GetMimelioControlPersonSavedTaskData(Guid manprocId)
        {
            ControlPersonTaskDataDB data = new ControlPersonTaskDataDB();
            StringBuilder sb = new StringBuilder();

            sb.Append("SELECT control_person_task_id, control_person_data_hash, control_person_load_date FROM DataExchange ");
            sb.Append("WHERE manproc_id = @manproc_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();

                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Defaults for NULL columns: a NULL task id or hash becomes an empty
                            // string, and a NULL load date stays null.
                            string taskId = string.Empty;
                            string hash = string.Empty;
                            DateTime? controlPersonLoadDate = null;

                            if (!reader.IsDBNull(0))
                                taskId = reader.GetString(0);

                            if (!reader.IsDBNull(1))
                                hash = reader.GetString(1);

                            if (!reader.IsDBNull(2))
                                controlPersonLoadDate = reader.GetDateTime(2);

                            // The task id is stored as text. For example, "42" parses to 42u and
                            // is assigned, while empty or non-numeric text, including a NULL
                            // column turned into an empty string above, leaves TaskId untouched.
                            uint taskIdVal = 0;
                            if (uint.TryParse(taskId, out taskIdVal))
                                data.TaskId = taskIdVal;

                            // The hash is always assigned, so a NULL column shows up as an empty
                            // string, not null.
                            data.InnOgrnHash = hash;
                            data.LoadDate = controlPersonLoadDate;
                        }
                    }
                }

                return data;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении идентификатора последнего сбора данных о КДЛ на пробили",
                                               ex);
            }
        }

        /// <summary>
        /// Upserts the task id and hash. On an existing row control_person_load_date is left as it
        /// is, and when a row has to be inserted no load date is supplied.
        /// </summary>
        public void UpdateMimelioControlPersonInformation(uint taskId, string hash, Guid manprocId)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("UPDATE DataExchange ");
            sb.Append("SET control_person_task_id = @control_person_task_id, ");
            sb.Append("control_person_data_hash = @control_person_data_hash ");
            sb.Append("WHERE manproc_id = @manproc_id");

            try
            {
                int rowsCount = 0;

                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();

                    // The uint is sent as its decimal string, which is the form
                    // GetMimelioControlPersonSavedTaskData parses back; for example, 42 is sent as
                    // "42".
                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_task_id", DbType.String, taskId.ToString());
                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_data_hash", DbType.String, hash);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

                    rowsCount = cmd.ExecuteNonQuery();
                }

                // Zero affected rows means no DataExchange row exists yet for manproc_id, so one
                // is inserted. If the insert throws an ApplicationException, the catch below
                // catches it and wraps it a second time.
                if (rowsCount == 0)
                    InsertMimelioControlPersonInformation(taskId, hash, manprocId);
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при сохранении данных о последнем сборе данных КДЛ на пробили", ex);
            }
        }

        /// <summary>
        /// Same upsert as the overload above, but it also writes control_person_load_date, both on
        /// update and on insert.
        /// </summary>
        public void UpdateMimelioControlPersonInformation(uint taskId, string hash, Guid manprocId, DateTime loadDate)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("UPDATE DataExchange ");
            sb.Append("SET control_person_task_id = @control_person_task_id, ");
            sb.Append("control_person_data_hash = @control_person_data_hash, ");
            sb.Append("control_person_load_date = @control_person_load_date ");
            sb.Append("WHERE manproc_id = @manproc_id");

            try
            {
                int rowsCount = 0;

                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();

                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_task_id", DbType.String, taskId.ToString());
                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_data_hash", DbType.String, hash);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_load_date", DbType.DateTime, loadDate);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

                    rowsCount = cmd.ExecuteNonQuery();
                }

                // Falls back to the insert that also carries the load date, keeping the update and
                // insert column sets aligned.
                if (rowsCount == 0)
                    InsertMimelioControlPersonInformation(taskId, hash, manprocId, loadDate);
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при сохранении данных о последнем сборе данных КДЛ на пробили", ex);
            }
        }

        /// <summary>
        /// Writes the hash and load date but leaves control_person_task_id untouched on an existing
        /// row. When no row matches, the insert does not supply the task id column either.
        /// </summary>
        public void UpdateMimelioControlPersonLoadDateIfFail(string hash, Guid manprocId, DateTime loadDate)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("UPDATE DataExchange ");
            sb.Append("SET control_person_data_hash = @control_person_data_hash, ");
            sb.Append("control_person_load_date = @control_person_load_date ");
            sb.Append("WHERE manproc_id = @manproc_id");

            try
            {
                int rowsCount = 0;

                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();

                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_data_hash", DbType.String, hash);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_load_date", DbType.DateTime, loadDate);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

                    rowsCount = cmd.ExecuteNonQuery();
                }

                // Zero rows updated means there is no row for this manproc_id, so the insert
                // without the task id column runs.
                if (rowsCount == 0)
                    InsertMimelioControlPersonLoadDateIfFail(hash, manprocId, loadDate);
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при сохранении времени загрузки о последнем сборе данных КДЛ на пробили", ex);
            }
        }
        

        /// <summary>
        /// Called only from the three-argument update after its UPDATE matched no rows; it does not
        /// check for an existing row itself, so calling it elsewhere may add a second row for the
        /// same manproc_id.
        /// </summary>
        private void InsertMimelioControlPersonInformation(uint taskId, string hash, Guid manprocId)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("INSERT INTO DataExchange ");
            sb.Append("(manproc_id, control_person_task_id, control_person_data_hash) ");
            sb.Append("VALUES (@manproc_id, @control_person_task_id, @control_person_data_hash)");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();

                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);
                    // Uses the same string form of the task id as the update path, so a row read
                    // back parses the same way whether it was inserted or updated.
                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_task_id", DbType.String, taskId.ToString());
                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_data_hash", DbType.String, hash);

                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при добавлении настроек обмена данных по процедуре.",
                                               ex);
            }
        }

        /// <summary>
        /// Called only from the four-argument update after a zero-row UPDATE; it writes all four
        /// columns in one statement.
        /// </summary>
        private void InsertMimelioControlPersonInformation(uint taskId, string hash, Guid manprocId, DateTime loadDate)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("INSERT INTO DataExchange ");
            sb.Append("(manproc_id, control_person_task_id, control_person_data_hash, control_person_load_date) ");
            sb.Append("VALUES (@manproc_id, @control_person_task_id, @control_person_data_hash, @control_person_load_date)");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();

                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_task_id", DbType.String, taskId.ToString());
                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_data_hash", DbType.String, hash);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_load_date", DbType.DateTime, loadDate);

                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при добавлении настроек обмена данных по процедуре.",
                                               ex);
            }
        }

        /// <summary>
        /// Insert counterpart of UpdateMimelioControlPersonLoadDateIfFail; control_person_task_id
        /// is left out of the column list.
        /// </summary>
        private void InsertMimelioControlPersonLoadDateIfFail(string hash, Guid manprocId, DateTime loadDate)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("INSERT INTO DataExchange ");
            sb.Append("(manproc_id, control_person_data_hash, control_person_load_date) ");
            sb.Append("VALUES (@manproc_id, @control_person_data_hash, @control_person_load_date)");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();

                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_data_hash", DbType.String, hash);
                    DBCommandsHelper.AddParameterWithValue(cmd, "@control_person_load_date", DbType.DateTime, loadDate);

                    // Reached only after the matching UPDATE affected zero rows.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при добавлении настроек обмена данных по процедуре с данными о времени загрузки КДЛ.",
                                               ex);
            }
        }


        /// <summary>
        /// Clears only the three control-person columns and keeps the row and its other columns.
        /// The affected row count is ignored, so a manproc_id with no row completes without error.
        /// A later update then finds the row and does not insert.
        /// </summary>
        public void DeleteMimelioTaskData(Guid manprocId)
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("UPDATE DataExchange ");
            sb.Append("SET control_person_task_id = NULL, ");
            sb.Append("control_person_data_hash = NULL, ");
            sb.Append("control_person_load_date = NULL ");
            sb.Append("WHERE manproc_id = @manproc_id");

            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();

                    DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при удалении сохранённых данных о сборе данных КДЛ", ex);
            }
        }
    }
}
