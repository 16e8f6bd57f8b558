/*
 * Runs a one-time data update of the Appointments table inside a caller-supplied connection and
 * transaction. It reads every appointment row through that transaction and loads procedures, users
 * and debtors through the data-access classes with null connection arguments. Each row is then
 * rewritten in memory: the history is reset to an empty JSON array, a missing author is taken from
 * the managing user, the assignee is set to the author, a missing end date is copied from the
 * start, and a task status is derived by comparing the end date with the release date given to the
 * constructor. Modified rows are written back in one adapter update.
 */
using System;
using GARTARO.Data.CS.UserPermission;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace OBVEVO.DBUpdate.AppointmentUpdate
{
    public class UpdateAppointmentsAssigneeAndHistories32300
    {
        /// <summary>
        /// Numeric codes written to task_status by GetTaskStatus.
        /// </summary>
        private enum StatusType
        {
            NoStatus = 0,
            ToDo = 1,
            Done = 3
        }

        private readonly ILog _log = LogManager.GetLogger(typeof (UpdateAppointmentsAssigneeAndHistories32300));
        private readonly DateTime _taskStateReleaseDate;
        /// <summary>
        /// Decides whether a missing author on procedure-linked rows is taken from the superuser
        /// before falling back to the manager lookup.
        /// </summary>
        private readonly bool _isEnterprise;

        public UpdateAppointmentsAssigneeAndHistories32300(DateTime releaseDate, bool isEnterprise)
        {
            _taskStateReleaseDate = releaseDate;
            _isEnterprise = isEnterprise;
        }

        /// <summary>
        /// Заполнение полей author_id (Идентификатор пользователя создавшего задачу) и assignee_id (Идентификатор пользователя которому назначена задача) пользователем - менеджером, 
        /// для старых задач. Установка нового статуса TaskStatus. 
        /// </summary>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            // Appointments are read through the update transaction; the lookup tables are loaded
            // before the empty check, so they are fetched even when there is nothing to update.
            var appointmentsDS = GetAllAppointments(connection, updateTrans);
            var manProcDS = ManagerProcedureBO.GetAll((IDbConnection)null);
            var managerDS = ManagerBO.GetAll((IDbTransaction)null);
            var userDS = UserBO.GetAll((IDbConnection)null);
            var deptorDS = DeptorBO.GetAll(true, (IDbConnection)null);

            if (appointmentsDS.Appointments.Count == 0)
                return;

            //пустой массив истории
            var appStatusHistory = new List<string>();
            // Serialized once and shared by every row; an empty List<string> serializes to [] in
            // Json.NET.
            var serializeObject = JsonConvert.SerializeObject(appStatusHistory);
            UserDS.UserRow user = null;

            if(_isEnterprise)
            {
                // A failure to resolve the superuser is only logged; user stays null and the
                // per-manager lookup below is used instead.
                try
                {
                    var userController = new UserPermissionController(connection);
                    var superuser = userController.GetSuperUser();

                    // Null when the superuser has no matching user row, which leads to the same
                    // fallback.
                    user = userDS.User.FirstOrDefault(u => u.user_id == superuser.Id);
                }
                catch(Exception ex)
                {
                    _log.ErrorFormat("Ошибка при получении суперпользователя: {0}", ex);
                }
            }

            foreach (AppointmentDS.AppointmentsRow appointmentsRow in appointmentsDS.Appointments)
            {
                appointmentsRow.histories = serializeObject;
 
                // Existing authors are kept; only rows with an empty author go through the two
                // lookups below.
                if (appointmentsRow.author_id == Guid.Empty)
                {
                    //пользователи могли создавать задачи через менеджерские процедуры - у них был установлен manproc_id
                    if (!appointmentsRow.Ismanproc_idNull() && appointmentsRow.manproc_id != Guid.Empty)
                    {
                        ManagerProcedureDS.ManagerProcedureRow manProc =
                            manProcDS.ManagerProcedure.FirstOrDefault(mp => mp.manproc_id == appointmentsRow.manproc_id);

                        if (manProc != null)
                        {
                            Guid managerId = manProc.manager_id;
                            // In enterprise mode the superuser becomes the author of
                            // procedure-linked rows; otherwise the first user bound to the
                            // procedure's manager does.
                            if(_isEnterprise && user != null)
                            {
                                appointmentsRow.author_id = user.user_id;
                            }
                            else
                            {
                                UserDS.UserRow userRow = userDS.User.FirstOrDefault(u => !u.Ismanager_idNull() && u.manager_id == managerId);
                                if (userRow != null)
                                {
                                    appointmentsRow.author_id = userRow.user_id;
                                }
                            }
                        }
                    }

                    // Second attempt, made only if the first left the author empty: debtor, then
                    // the first procedure for that debtor, then its manager's user. This path
                    // never uses the superuser, and if both attempts fail the author stays
                    // Guid.Empty.
                    if (!appointmentsRow.Isdebtor_idNull() && appointmentsRow.debtor_id != Guid.Empty && appointmentsRow.author_id == Guid.Empty)
                    {
                        //если автор задачи менеджер - сохраняем его в поле автор сразу
                        var deptorRow = deptorDS.Deptor.FirstOrDefault(d => d.deptor_id == appointmentsRow.debtor_id);
                        if (deptorRow != null)
                        {
                            ManagerProcedureDS.ManagerProcedureRow manProcRow =
                                manProcDS.ManagerProcedure.FirstOrDefault(mp => mp.deptor_id == deptorRow.deptor_id);
                           
                            if (manProcRow != null)
                            {
                                Guid managerId = manProcRow.manager_id;
                                UserDS.UserRow userRow = userDS.User.FirstOrDefault(u => !u.Ismanager_idNull() && u.manager_id == managerId);
  
                                if (userRow != null)
                                {
                                    appointmentsRow.author_id = userRow.user_id;
                                }
                            }
                        }
                    }
                }

                // The assignee mirrors the author after resolution, including Guid.Empty when no
                // author was found.
                appointmentsRow.assignee_id = appointmentsRow.author_id;

              
                DateTime lessonStartDateTime = appointmentsRow.appointment_date;
                // A null end date is set to the start date, so the status of such rows is judged
                // on their start time.
                if (appointmentsRow.Isappointment_end_dateNull())
                {
                    appointmentsRow.appointment_end_date = lessonStartDateTime;
                }

                // Status is computed after the null fill above, so it always sees a non-null end
                // date.
                appointmentsRow.task_status = GetTaskStatus(appointmentsRow.appointment_end_date, appointmentsRow.type, appointmentsRow.done);
            }

            UpdateAppointmentsAssigneeAndHistories(connection, updateTrans, appointmentsDS);
        }

        /// <summary>
        /// Done takes priority over dates. For open tasks, an end date equal to or after the
        /// release date gives 1 and an earlier one gives 0; for example, with a noon release, an
        /// open task ending at noon gets 1 and one ending an hour earlier gets 0.
        /// </summary>
        private int GetTaskStatus(DateTime lessonDate, int appointmentType, bool isDone)
        {
            //если задача завершена
            if (isDone)
                return (int)StatusType.Done;

            if (lessonDate >= _taskStateReleaseDate)
            {
                return (int)StatusType.ToDo;
            }
            return (int)StatusType.NoStatus;
        }

        /// <summary>
        /// Получить все записи о мероприятиях/звонках
        /// </summary>
        private AppointmentDS GetAllAppointments(IDbConnection connection, IDbTransaction trans)
        {
            string query = "SELECT * FROM Appointments";

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = query;
                    command.Transaction = trans;

                    // Mapping the default source table name to Appointments makes Fill load rows
                    // into the typed table rather than a new table named Table.
                    IDbDataAdapter adapter = connection.GetAdapter();
                    adapter.TableMappings.Add("Table", "Appointments");
                    adapter.SelectCommand = command;

                    var ds = new AppointmentDS();
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch(Exception e)
            {
                // Any read failure is rethrown as BOException, with the original exception kept as
                // the inner exception.
                throw new BOException("Произошла ошибка при получении задач из раздела Планирование", e);
            }
        }

        /// <summary>
        /// Обновление записей в таблице
        /// </summary>
        private void UpdateAppointmentsAssigneeAndHistories(IDbConnection connection, IDbTransaction transUpdate, AppointmentDS dataSet)
        {
            var sqlUpdate = new StringBuilder();
            sqlUpdate.Append("UPDATE Appointments SET ");
            sqlUpdate.Append("author_id=@author_id, ");
            sqlUpdate.Append("assignee_id=@assignee_id, ");
            sqlUpdate.Append("histories=@histories, ");
            sqlUpdate.Append("task_status=@task_status, ");
            sqlUpdate.Append("appointment_end_date=@appointment_end_date ");
            sqlUpdate.Append("WHERE ");
            sqlUpdate.Append("appointment_id = @appointment_id ");

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = sqlUpdate.ToString();
                    command.Transaction = transUpdate;

                    // Parameters carry no values; each one is bound to a source column, so the
                    // adapter fills it from every changed row it sends.
                    command.AddParameterWithoutValue("@author_id", DbType.Guid, 0, "author_id");
                    command.AddParameterWithoutValue("@assignee_id", DbType.Guid, 0, "assignee_id");
                    command.AddParameterWithoutValue("@histories", DbType.String, 0, "histories");
                    command.AddParameterWithoutValue("@task_status", DbType.Int32, 0, "task_status");
                    command.AddParameterWithoutValue("@appointment_end_date", DbType.DateTime, 0, "appointment_end_date");

                    command.AddParameterWithoutValue("@appointment_id", DbType.Guid, 0, "appointment_id");

                    IDbDataAdapter adapter = connection.GetAdapter();
                    adapter.TableMappings.Add("Table", "Appointments");
                    adapter.UpdateCommand = command;

                    // Only rows in the Modified state are sent; GetChanges returns null when there
                    // are none, so an empty dataset is substituted and Update sends nothing.
                    var appointmentDs = (AppointmentDS)dataSet.GetChanges(DataRowState.Modified);
                    if (appointmentDs == null)
                    {
                        appointmentDs = new AppointmentDS();
                    }

                    // Runs the UPDATE once per modified row inside the given transaction; commit
                    // or rollback is left to the caller.
                    adapter.Update(appointmentDs);
                }
            }
            catch (Exception e)
            {
                // Any write failure is wrapped in BOException, and the transaction is not rolled
                // back here.
                throw new BOException("Произошла ошибка при обновлении записей о мероприятиях раздела планирование", e);
            }
        }
    }
}
