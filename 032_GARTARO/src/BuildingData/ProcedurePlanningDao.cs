using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using OBVEVO.SharpUtils.Actions;
using OBVEVO.Domain.Procedures;
using GARTARO.Domain;
using Newtonsoft.Json;
using OBVEVO.Data;
using GARTARO.Data.CS.ProcedureRegister.DAO;
using GARTARO.Data.CS;
using Common = GARTARO.Data.CS.Common;
using System.Runtime;
using OBVEVO.Common;

namespace BuildingData
{
    /// <summary>
    /// Представляет набор процедур для регистрации мероприятий процедуры.
    /// </summary>
    internal class ProcedurePlanningDao : RegisterDAO
    {
        /// <summary>
        /// Инициализирует экземпляр <see cref="ProcedurePlanningDao"/>.
        /// </summary>
        /// <param name="conn">Соединение с источником данных, которое будет использовано 
        /// для выполнения процедур</param>
        public ProcedurePlanningDao(IDbConnection conn) : base(conn) { }


        /// <summary>
        /// Выполняет получение мероприятий по указанному идентификатору типа процедуры.
        /// </summary>
        /// <param name="procedureId">Идентификатор типа процедуры.</param>
        /// <param name="transaction">Транзакция, в рамках которой выполняется данный запрос</param>
        /// <returns>Список мероприятий.</returns>
        public ActionDS GetActionsByProcedureType(Guid procedureId, IDbTransaction transaction)
        {
            // "manproc_id IS NULL" selects only template actions for the procedure type, not
            // copies already tied to a concrete procedure.
            string sql = "SELECT * FROM ActionList WHERE procedure_id=@procedure_id AND manproc_id IS NULL";

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    // Заполняем структуру запроса
                    command.CommandText = sql;
                    command.Parameters.Add(CreateParameter(command, "@procedure_id", DbType.Guid, procedureId));
                    command.Transaction = transaction;

                    // Выполняем запрос к БД
                    IDbDataAdapter adapter = Common.CreateDataAdapter(_connection);
                    // The rows land in the Action table of ActionDS. Without this mapping Fill
                    // would create a separate table named "Table".
                    adapter.TableMappings.Add("Table", "Action");
                    adapter.SelectCommand = command;
                    ActionDS ds = new ActionDS();
                    // An unknown procedure type gives an empty table, not an error.
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении мероприятий по типу процедуры", ex);
            }
        }

        /// <summary>
        /// Заполняет абстрактные мероприятия статусами для дальнейшего отображения в разделе "Печать документов".
        /// </summary>
        /// <param name="ds">Мероприятия, которые необходимо заполнить для отображения в разделе "Печать документов".</param>
        /// <param name="transaction">Транзакция, в рамках которой выполняется данный запрос</param>
        public void InsertActionStatuses(ActionStatusDS ds, IDbTransaction transaction)
        {
            // The values come from the ActionStatus rows through the source columns named in the
            // parameters; rows built by CreateActionStatuses are all in the Added state.
            StringBuilder sql = new StringBuilder();
            sql.Append("INSERT INTO ActionStatus (");
            sql.Append("manproc_id, action_id, document_body, done_action, ");
            sql.Append("done_date, planned_date, deadline_modified, is_hided");
            sql.Append(") ");
            sql.Append("VALUES (");
            sql.Append("@manproc_id, @action_id, @document_body, @done_action, ");
            sql.Append("@done_date, @planned_date, @deadline_modified, @is_hided");
            sql.Append(")");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    // Заполняем структуру запроса
                    command.CommandText = sql.ToString();
                    command.Transaction = transaction;

                    // Заполняем параметры запроса
                    Common.AddParameterWithSize(command, "@manproc_id", DbType.Guid, 0, "manproc_id");
                    Common.AddParameterWithSize(command, "@action_id", DbType.Guid, 0, "action_id");
                    Common.AddParameterWithSize(command, "@document_body", DbType.String, 0, "document_body");
                    Common.AddParameterWithSize(command, "@done_action", DbType.Boolean, 0, "done_action");
                    Common.AddParameterWithSize(command, "@done_date", DbType.DateTime, 0, "done_date");
                    Common.AddParameterWithSize(command, "@planned_date", DbType.DateTime, 0, "planned_date");
                    Common.AddParameterWithSize(command, "@deadline_modified", DbType.Boolean, 0, "deadline_modified");
                    Common.AddParameterWithSize(command, "@is_hided", DbType.Boolean, 0, "is_hided");

                    // Выполняем запрос к БД
                    IDbDataAdapter adapter = Common.CreateDataAdapter(_connection);
                    adapter.InsertCommand = command;
                    adapter.TableMappings.Add("Table", "ActionStatus");
                    // Inserts one status per action row, within the caller's transaction.
                    adapter.Update(ds);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при добавлении мероприятия в раздел Печать документов", ex);
            }
        }

        /// <summary>
        /// Выполняет получение информации о пользователе по его уникальному идентификатору.
        /// </summary>
        /// <param name="userId">Уникальный идентификатор пользователя.</param>
        /// <param name="transaction">Транзакция, в рамках которой выполняется данный запрос</param>
        /// <returns>Информация о пользователе.</returns>
        public User GetUserById(Guid userId, IDbTransaction transaction)
        {
            // Создаем структуру запроса
            string[] columns = { "user_id", "manager_id", "login", "fullname" };
            // The column order in this array fixes the ordinals 0 to 3 that the reader uses below.
            IDbCommand command = Common.CreateSelectByGuidCommandWithColumns(_connection, "UserList", columns, "user_id", userId);

            try
            {
                // Выполняем запрос и проверяем наличие возвращенных строк
                User user = null;
                using (command)
                {
                    // Выполняем запрос и проверяем наличие возвращенных строк
                    command.Transaction = transaction;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        // Only the first row is read. No row leaves user null, so callers must
                        // check for null before using it.
                        if (reader.Read()) // Если есть хотя бы одна строка
                        {
                            // Заполняем модель данных полученной строкой
                            user = new User();
                            // user_id is read without a null check; the other three columns may be
                            // NULL and then keep the defaults of User.
                            user.Id = reader.GetGuid(0);
                            if (!reader.IsDBNull(1)) { user.ManagerId = reader.GetGuid(1); }
                            if (!reader.IsDBNull(2)) { user.Login = reader.GetString(2); }
                            if (!reader.IsDBNull(3)) { user.FullName = reader.GetString(3); }
                        }
                    }
                }

                return user;
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении данных о пользователе", ex);
            }
        }

        /// <summary>
        /// Выполняет получение настроек для раздела планирования.
        /// </summary>
        /// <param name="userId">Идентификатор пользователя, для которого выполняется получение настроек.</param>
        /// <param name="transaction">Транзакция, в рамках которой выполняется данный запрос</param>
        /// <returns>Настройки для раздела планирования.</returns>
        private Dictionary<string, object> GetSchedulerOptions(Guid userId, IDbTransaction transaction)
        {
            // Создаем структуру запроса
            Dictionary<string, object> options = null;
            // The column holds the scheduler settings as a JSON object, stored under the column
            // name as spelled here.
            string[] columns = { "scheduller_options" };
            IDbCommand command = Common.CreateSelectByGuidCommandWithColumns(_connection, "UserList", columns, "user_id", userId);

            try
            {
                // Выполняем запрос и проверяем наличие возвращенных строк
                using (command)
                {
                    // Выполняем запрос и проверяем наличие возвращенных строк
                    command.Transaction = transaction;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        // No user row or a NULL column returns null options. Malformed JSON throws
                        // and is wrapped below.
                        if (reader.Read() && !reader.IsDBNull(0))
                        {
                            // Заполняем модель данных полученной строкой
                            options = JsonConvert.DeserializeObject<Dictionary<string, object>>(reader.GetString(0));
                        }
                    }
                }

                return options;
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении настроек раздела планирования", ex);
            }
        }

        /// <summary>
        /// Добавляет события (встречи) в график раздела планирование.
        /// </summary>
        /// <param name="procInfo">Информация о процедуре.</param>
        /// <param name="actions">Информация о мероприятиях, на основе которых выполняется добавление событий.</param>
        /// <param name="user">Информация о пользователе, который выполняет добавление событий.</param>
        /// <param name="transaction">Транзакция, в рамках которой выполняется данный запрос.</param>
        public void AddPlannedEvents(CourtProcedureInfo procInfo, ActionDS actions, User user, IDbTransaction transaction)
        {
            try
            {
                // Options are read once for the whole batch, so every event created here gets the
                // same sync flag.
                Dictionary<string, object> options = GetSchedulerOptions(user.Id, transaction);
                bool syncOther = IsSyncOtherEnabled(options);

                // Actions without a deadline or start point are skipped inside AddPlannedEvent, so
                // the number of events can be lower than the number of actions.
                foreach (ActionDS.ActionRow action in actions.Action)
                {
                    AddPlannedEvent(procInfo, action, user, syncOther, transaction);
                }
            }
            catch (Exception ex)
            {
                // A failure on any action wraps and rethrows. Events already inserted stay pending
                // in the same transaction.
                throw new Exception("Произошла ошибка при добавлении событий в раздел планирование", ex);
            }
        }

        /// <summary>
        /// Добавляет событие (встречу) в график раздела планирование.
        /// </summary>
        /// <param name="procInfo">Информация о процедуре.</param>
        /// <param name="action">Информация о мероприятии, на основе которого выполняется добавление события.</param>
        /// <param name="user">Информация о пользователе, который выполняет добавление события.</param>
        /// <param name="isSendToGoogleCalendar">Признак необходимости синхронизации события с google календарем.</param>
        /// <param name="transaction">Транзакция, в рамках которой выполняется данный запрос.</param>
        private void AddPlannedEvent(CourtProcedureInfo procInfo, ActionDS.ActionRow action, User user, bool isSendToGoogleCalendar, IDbTransaction transaction)
        {
            // A deadline of 0 or a missing from_date means the action has no due date, so no
            // planner task is created.
            if (action.deadline == 0 || action.Isfrom_dateNull()) { return; }
            DateTime? appointmentDate = CalculateAppointmentDate(procInfo, action);
            // A null date or 1900-01-01 counts as empty and also creates no task.
            if (IsEmptyDate(appointmentDate)) { return; }

            Appointment appointment = new Appointment();
            appointment.ID = Guid.NewGuid();
            appointment.AuthorID = user.Id;
            // The template's recommendations become the task body, its name the short title, and
            // its description the law text.
            appointment.Description = action.recommendations;
            appointment.ShortDescription = action.name;
            appointment.ManProcID = procInfo.ManProcId;
            appointment.DebtorID = procInfo.Debtor.Id;
            appointment.Notes = string.Empty;
            appointment.LawText = action.description;
            appointment.Done = false;
            // Type 1 and TaskStatus 1 are the values a newly created task from a template is
            // written with.
            appointment.Type = 1;
            appointment.Debtor = procInfo.Debtor.ShortName;
            // The action's priority is stored in Tag, while Priority itself is always 0 here.
            appointment.Tag = action.priority;
            appointment.Priority = 0;
            // RefID links the task back to the template action it came from.
            appointment.RefID = action.action_id;
            appointment.AppointmentDate = appointmentDate.Value;
            appointment.Casenumber = procInfo.OrderNumber;
            appointment.TaskStatus = 1;
            // The registering user is both author and assignee.
            appointment.AssigneeId = user.Id;
            appointment.SendToGoogleCalendar = isSendToGoogleCalendar;

            // Histories is stored as a JSON array; a new task starts with a single "created" entry
            // stamped with local time and the user's login.
            List<TaskHistoryItem> histories = new List<TaskHistoryItem>();
            histories.Add(new TaskHistoryItem
            {
                TaskDate = DateTime.Now,
                Descr = "Задача создана",
                UserName = user.Login
            });
            appointment.Histories = JsonConvert.SerializeObject(histories);

            InsertAppointment(appointment, transaction);
        }

        /// <summary>
        /// Проверяет, необходимо ли синхронизировать другие мероприятия, связанные с событиями.
        /// </summary>
        /// <param name="schedullerOptions">Настройки раздела планирования.</param>
        /// <returns>true, если необходимо выполнять синхронизацию.</returns>
        private bool IsSyncOtherEnabled(Dictionary<string, object> schedullerOptions)
        {
            // A missing dictionary or key means no sync. Convert.ToBoolean accepts a bool or a
            // "true"/"false" string; any other value throws, which fails the whole
            // AddPlannedEvents call.
            return schedullerOptions != null
                && schedullerOptions.ContainsKey("syncOther")
                && Convert.ToBoolean(schedullerOptions["syncOther"]);
        }

        /// <summary>
        /// Выполняет непосредственную вставку в БД события (встречи) в график раздела планирование.
        /// </summary>
        /// <param name="item">Информация о событии (встрече).</param>
        /// <param name="transaction">Транзакция, в рамках которой выполняется данный запрос.</param>
        private void InsertAppointment(Appointment item, IDbTransaction transaction)
        {
            // The 26 columns and parameters must stay in the same order and count.
            StringBuilder sql = new StringBuilder();
            sql.Append("INSERT INTO Appointments(");
            sql.Append("appointment_id, author_id, debtor_id, manproc_id, ");
            sql.Append("appointment_date, short_description, description, done, ");
            sql.Append("law_text, notes, type, debtor_name, ");
            sql.Append("ref_id, priority, tag, google_event_id, ");
            sql.Append("send_to_google_calendar, appointment_end_date, updated_date, is_unread, ");
            sql.Append("url, address, hearing_place, task_status, ");
            sql.Append("histories, assignee_id");
            sql.Append(") VALUES (");
            sql.Append("@appointment_id, @author_id, @debtor_id, @manproc_id, ");
            sql.Append("@appointment_date, @short_description, @description, @done, ");
            sql.Append("@law_text, @notes, @type, @debtor_name, ");
            sql.Append("@ref_id, @priority, @tag, @google_event_id, ");
            sql.Append("@send_to_google_calendar, @appointment_end_date, @updated_date, @is_unread, ");
            sql.Append("@url, @address, @hearing_place, @task_status, ");
            sql.Append("@histories, @assignee_id)");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    // Заполняем структуру запроса
                    command.CommandText = sql.ToString();
                    command.Transaction = transaction;

                    // Заполняем параметры запроса
                    Common.AddTypedParameter(command, "@appointment_id", DbType.Guid, item.ID);
                    Common.AddTypedParameter(command, "@author_id", DbType.Guid, item.AuthorID);
                    Common.AddTypedParameter(command, "@debtor_id", DbType.Guid, item.DebtorID);
                    Common.AddTypedParameter(command, "@manproc_id", DbType.Guid, item.ManProcID);
                    Common.AddTypedParameter(command, "@appointment_date", DbType.DateTime, Common.DbValue(item.AppointmentDate));
                    Common.AddTypedParameter(command, "@short_description", DbType.String, Common.DbValue(item.ShortDescription));
                    Common.AddTypedParameter(command, "@description", DbType.String, Common.DbValue(item.Description));
                    Common.AddTypedParameter(command, "@done", DbType.Boolean, item.Done);
                    Common.AddTypedParameter(command, "@law_text", DbType.String, Common.DbValue(item.LawText));
                    Common.AddTypedParameter(command, "@notes", DbType.String, Common.DbValue(item.Notes));
                    Common.AddTypedParameter(command, "@type", DbType.Int32, item.Type);
                    Common.AddTypedParameter(command, "@debtor_name", DbType.String, Common.DbValue(item.Debtor));
                    Common.AddTypedParameter(command, "@ref_id", DbType.Guid, Common.DbValue(item.RefID));
                    Common.AddTypedParameter(command, "@priority", DbType.Int32, Common.DbValue(item.Priority));
                    Common.AddTypedParameter(command, "@tag", DbType.Int32, Common.DbValue(item.Tag));
                    Common.AddTypedParameter(command, "@google_event_id", DbType.String, Common.DbValue(item.GoogleEventId));
                    Common.AddTypedParameter(command, "@send_to_google_calendar", DbType.Boolean, item.SendToGoogleCalendar);
                    Common.AddTypedParameter(command, "@appointment_end_date", DbType.DateTime, Common.DbValue(item.AppointmentEndDate));
                    Common.AddTypedParameter(command, "@updated_date", DbType.DateTime, Common.DbValue(item.UpdatedDate));
                    Common.AddTypedParameter(command, "@is_unread", DbType.Boolean, item.IsUnread);
                    Common.AddTypedParameter(command, "@url", DbType.String, Common.DbValue(item.Url));
                    Common.AddTypedParameter(command, "@address", DbType.String, Common.DbValue(item.Address));
                    Common.AddTypedParameter(command, "@hearing_place", DbType.String, Common.DbValue(item.HearingPlace));
                    Common.AddTypedParameter(command, "@task_status", DbType.Int32, item.TaskStatus);
                    // Histories is passed without DbValue, so it must already be set;
                    // AddPlannedEvent always fills it.
                    Common.AddTypedParameter(command, "@histories", DbType.String, item.Histories);
                    Common.AddTypedParameter(command, "@assignee_id", DbType.Guid, item.AssigneeId);

                    // Выполняем запрос к БД
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при добавление события в раздел планирования", ex);
            }
        }

        /// <summary>
        /// Выполняет получение идентификатора типа процедуры, используемого в диалоге регистрации процедуры.
        /// </summary>
        /// <param name="manProcId">Идентификатор процедуры в форме регистрации которой предпринято действие.</param>
        /// <param name="transaction">Транзакция, в рамках которой выполняется данный запрос</param>
        /// <returns>Идентификатор типа процедуры.</returns>
        public Guid GetProcedureTypeId(Guid manProcId, IDbTransaction transaction)
        {
            // Reads the procedure type of a concrete procedure, used to pick its template actions.
            string sql = "SELECT procedure_id FROM ManagerProcedure WHERE manproc_id = @manproc_id";

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    // Заполняем структуру запроса
                    command.CommandText = sql;
                    command.Transaction = transaction;

                    // Заполняем параметры запроса
                    Common.AddTypedParameter(command, "@manproc_id", DbType.Guid, manProcId);

                    // Выполняем запрос к БД
                    object result = command.ExecuteScalar();
                    // Both no row and a NULL procedure_id give Guid.Empty, so callers must treat
                    // Guid.Empty as "not found".
                    if (!Common.IsDBNull(result))
                    {
                        return (Guid)result;
                    }

                    return Guid.Empty;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении идентификатора типа процедуры по процедуре", ex);
            }
        }

        /// <summary>
        /// Создает набор документов для возможности дальнейшей печати.
        /// </summary>
        /// <param name="ds">Мероприятия, на основе которых необходимо создать данные для печати документов.</param>
        /// <param name="manProcId">Идентификатор процедуры, для которой необходимо печатать документы.</param>
        /// <returns>Набор данных, готовый для записи в БД.</returns>
        public ActionStatusDS CreateActionStatuses(ActionDS ds, Guid manProcId)
        {
            // The rows are only built in memory here; InsertActionStatuses writes them.
            ActionStatusDS result = new ActionStatusDS();

            foreach (ActionDS.ActionRow action in ds.Action)
            {
                // One status per template action. Every status starts as not done, not hidden and
                // without a document, with no planned or done date.
                ActionStatusDS.ActionStatusRow row = result.ActionStatus.NewActionStatusRow();
                row.action_id = action.action_id;
                row.manproc_id = manProcId;
                row.Setplanned_dateNull();
                row.Setdocument_bodyNull();
                row.done_action = false;
                row.deadline_modified = false;
                row.is_hided = false;
                row.Setdone_dateNull();
                result.ActionStatus.AddActionStatusRow(row);
            }

            return result;
        }

        /// <summary>
        /// Выполняет расчет даты, используемой при добавлении встречи.
        /// </summary>
        /// <param name="procInfo">Информация о процедуре.</param>
        /// <param name="action">Информация о мероприятии.</param>
        /// <param name="defaultDate">Дата, используемая, если рассчитать дату не удалось.</param>
        /// <returns>Дата встречи.</returns>
        private DateTime? CalculateAppointmentDate(CourtProcedureInfo procInfo, ActionDS.ActionRow action, DateTime? defaultDate = null)
        {
            // With no deadline or start point the fallback date is returned if given, otherwise
            // null.
            if (action.deadline == 0 || action.Isfrom_dateNull())
            {
                if (!IsEmptyDate(defaultDate)) { return defaultDate.Value; }
                return null;
            }

            string fromDate = action.from_date;
            string preposition = string.Empty;
            // A NULL preposition becomes an empty string, which ShiftDate treats as a forward
            // shift.
            if (!action.Ispreposition_of_timeNull()) { preposition = action.preposition_of_time; }
            // DateTime.MinValue marks "not calculated". It stays so for an unknown from_date or an
            // empty source date.
            DateTime result = new DateTime();

            switch (fromDate)
            {
                case "procedure_start":
                case "assigned_manager_date":
                    // Both keys count from the order date. The date strings are parsed with
                    // Convert.ToDateTime under the current culture, and an unparsable value
                    // throws.
                    if (!string.IsNullOrEmpty(procInfo.OrderDate))
                    {
                        DateTime orderDate = Convert.ToDateTime(procInfo.OrderDate);
                        result = ShiftDate(orderDate, preposition, action.skip_months, action.skip_days, action.work_days);
                    }
                    break;
                case "proc_start_resolute":
                    // The resolution date takes precedence; the order date is used only when the
                    // resolution date is empty.
                    if (!string.IsNullOrEmpty(procInfo.OrderDate) || !string.IsNullOrEmpty(procInfo.DateResolution))
                    {
                        DateTime startDate = !string.IsNullOrEmpty(procInfo.DateResolution) ? 
                            Convert.ToDateTime(procInfo.DateResolution) : Convert.ToDateTime(procInfo.OrderDate);
                        result = ShiftDate(startDate, preposition, action.skip_months, action.skip_days, action.work_days);
                    }
                    break;
                case "next_session_date":
                    // The string property only gates the calculation; the date itself is taken
                    // from NextSessionDateTime.
                    if (!string.IsNullOrEmpty(procInfo.NextSessionDate))
                    {
                        DateTime sessionDate = procInfo.NextSessionDateTime;
                        result = ShiftDate(sessionDate, preposition, action.skip_months, action.skip_days, action.work_days);
                    }
                    break;
                case "procedure_finish":
                    if (!string.IsNullOrEmpty(procInfo.FinishDate))
                    {
                        DateTime finishDate = Convert.ToDateTime(procInfo.FinishDate);
                        result = ShiftDate(finishDate, preposition, action.skip_months, action.skip_days, action.work_days);
                    }
                    break;
            }

            // The fallback replaces only the MinValue marker, not a date that was actually
            // calculated.
            if (result == DateTime.MinValue && !IsEmptyDate(defaultDate)) { result = defaultDate.Value; }
            if (result == DateTime.MinValue) { return null; }

            return result;
        }

        /// <summary>
        /// Выполняет расчет даты для установки в графике раздела планирование.
        /// </summary>
        /// <param name="date">От даты.</param>
        /// <param name="prepositionOfTime">Направление движения времени.</param>
        /// <param name="skipMonths">Сколько пропустить месяцев.</param>
        /// <param name="skipDays">Сколько пропустить дней.</param>
        /// <param name="isWorkDays">Является ли отсрочка выраженная в днях рабочими.</param>
        /// <returns>Дата для установки в графике.</returns>
        private DateTime ShiftDate(DateTime date, string prepositionOfTime, int skipMonths, int skipDays, bool isWorkDays)
        {
            // direction is +1 for a forward shift and -1 when the preposition is "За", meaning
            // before the base date.
            int direction = 1;
            DateTime result = date;
            // The work-day calendar is loaded from the configured root on every call.
            WorkCalendarManager calendar = new WorkCalendarManager(Settings.Instance.AConnectedFMRoot);

            if (prepositionOfTime == "За") { direction = -1; }
            // Months are applied first. For example, 10 March plus 1 month and 5 calendar days
            // gives 15 April; with "За" it gives 5 February.
            if (skipMonths > 0) { result = result.AddMonths(skipMonths * direction); }

            if (isWorkDays)
            {
                // In work-day mode the calendar counts from the month-shifted date. Before the base
                // date it receives a negative count, after it a positive one.
                if (direction < 0) { result = calendar.GetFirstWorkDateForPeriod(result, skipDays * direction); }
                else { result = calendar.GetLastWorkDateForPeriod(result, skipDays); }

                return result;
            }

            // In calendar-day mode the skipped days are added to the month-shifted date in the
            // same direction.
            return result.AddDays(skipDays * direction);
        }

        /// <summary>
        /// Проверяет, что указанная дата является пустой.
        /// </summary>
        /// <param name="date">Дата, которую необходимо проверить.</param>
        /// <returns>true, если дата пустая.</returns>
        private bool IsEmptyDate(DateTime? date)
        {
            if (!date.HasValue) { return true; }
            return IsEmptyDate(date.Value);
        }

        /// <summary>
        /// Проверяет, что указанная дата является пустой.
        /// </summary>
        /// <param name="date">Дата, которую необходимо проверить.</param>
        /// <returns>true, если дата пустая.</returns>
        private bool IsEmptyDate(DateTime date)
        {
            // Only exactly 1900-01-01 00:00 counts as empty; DateTime.MinValue and any time of day
            // on that date do not.
            DateTime emptyDate = new DateTime(1900, 1, 1);
            if (DateTime.Compare(date, emptyDate) == 0) { return true; }
            return false;
        }
    }
}
