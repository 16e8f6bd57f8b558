using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using GARTARO.Domain;
using GARTARO.MoveProcedure.RItoUD.Models;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    /// <summary>
    /// Tasks of the planning section (table Appointments) created for the moved procedure.
    /// </summary>
    internal class AppointmentDAO
    {
        private readonly IDbConnection _conn;

        public AppointmentDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        private const string COPIED_COLUMNS = "debtor_id, appointment_date, short_description, description, done, law_text, notes, type, " +
            "debtor_name, priority, tag, google_event_id, send_to_google_calendar, appointment_end_date, updated_date, is_unread, url, " +
            "address, hearing_place, task_status, histories, assignee_id, casenumber";

        public List<AppointmentIds> GetAppointmentsByManprocId(Guid manprocId, IDbTransaction tr)
        {
            using (var cmd = _conn.CreateCommand())
            {
                cmd.CommandText = "SELECT appointment_id, ref_id, type FROM Appointments WHERE manproc_id = @manproc_id";
                cmd.Transaction = tr;
                cmd.AddParameterWithValue("@manproc_id", DbType.Guid, manprocId);
                return DBCommandsHelper.GetAllRowsToObjectList<AppointmentIds>(cmd);
            }
        }

        /// <summary>
        /// Copies a task to the new procedure with its (possibly remapped) reference; the author is
        /// replaced when one is given.
        /// </summary>
        public void CopyAppointmentTo(Guid newManprocId, Guid? authorUserId, AppointmentIds appointment, IDbTransaction tr)
        {
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = "INSERT INTO Appointments (appointment_id, manproc_id, ref_id, author_id, " + COPIED_COLUMNS + ") " +
                        "SELECT @new_id, @manproc_id, @ref_id, " + (authorUserId.HasValue ? "@author_id" : "author_id") + ", " + COPIED_COLUMNS +
                        " FROM Appointments WHERE appointment_id = @appointment_id";
                    cmd.Transaction = tr;
                    cmd.AddParameterWithValue("@new_id", DbType.Guid, Guid.NewGuid());
                    cmd.AddParameterWithValue("@manproc_id", DbType.Guid, newManprocId);
                    cmd.AddParameterWithValue("@ref_id", DbType.Guid, appointment.RefId);
                    if (authorUserId.HasValue)
                        cmd.AddParameterWithValue("@author_id", DbType.Guid, authorUserId.Value);
                    cmd.AddParameterWithValue("@appointment_id", DbType.Guid, appointment.AppointmentId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании задачи в другую процедуру.", ex);
            }
        }

        public void InsertAppointment(Appointment item, IDbTransaction tr)
        {
            var sql = new StringBuilder();
            sql.Append("INSERT INTO Appointments (appointment_id, author_id, debtor_id, manproc_id, appointment_date, short_description, ");
            sql.Append("description, done, law_text, notes, type, debtor_name, ref_id, priority, tag, send_to_google_calendar, ");
            sql.Append("task_status, histories, assignee_id, casenumber) VALUES (@appointment_id, @author_id, @debtor_id, @manproc_id, ");
            sql.Append("@appointment_date, @short_description, @description, @done, @law_text, @notes, @type, @debtor_name, @ref_id, ");
            sql.Append("@priority, @tag, @send_to_google_calendar, @task_status, @histories, @assignee_id, @casenumber)");
            try
            {
                using (IDbCommand cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = sql.ToString();
                    cmd.Transaction = tr;
                    cmd.AddParameterWithValue("@appointment_id", DbType.Guid, item.ID);
                    cmd.AddParameterWithValue("@author_id", DbType.Guid, item.AuthorID);
                    cmd.AddParameterWithValue("@debtor_id", DbType.Guid, item.DebtorID);
                    cmd.AddParameterWithValue("@manproc_id", DbType.Guid, DBCommandsHelper.DbValue(item.ManProcID));
                    cmd.AddParameterWithValue("@appointment_date", DbType.DateTime, item.AppointmentDate);
                    cmd.AddParameterWithValue("@short_description", DbType.String, DBCommandsHelper.DbValue(item.ShortDescription));
                    cmd.AddParameterWithValue("@description", DbType.String, DBCommandsHelper.DbValue(item.Description));
                    cmd.AddParameterWithValue("@done", DbType.Boolean, item.Done);
                    cmd.AddParameterWithValue("@law_text", DbType.String, DBCommandsHelper.DbValue(item.LawText));
                    cmd.AddParameterWithValue("@notes", DbType.String, DBCommandsHelper.DbValue(item.Notes));
                    cmd.AddParameterWithValue("@type", DbType.Int32, item.Type);
                    cmd.AddParameterWithValue("@debtor_name", DbType.String, DBCommandsHelper.DbValue(item.Debtor));
                    cmd.AddParameterWithValue("@ref_id", DbType.Guid, item.RefID);
                    cmd.AddParameterWithValue("@priority", DbType.Int32, item.Priority);
                    cmd.AddParameterWithValue("@tag", DbType.Int32, item.Tag);
                    cmd.AddParameterWithValue("@send_to_google_calendar", DbType.Boolean, item.SendToGoogleCalendar);
                    cmd.AddParameterWithValue("@task_status", DbType.Int32, item.TaskStatus);
                    cmd.AddParameterWithValue("@histories", DbType.String, DBCommandsHelper.DbValue(item.Histories));
                    cmd.AddParameterWithValue("@assignee_id", DbType.Guid, item.AssigneeId);
                    cmd.AddParameterWithValue("@casenumber", DbType.String, DBCommandsHelper.DbValue(item.Casenumber));
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при добавлении задачи в раздел планирования", ex);
            }
        }
    }
}
