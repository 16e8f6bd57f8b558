/*
 * Reads and writes task sets and appointments for a procedure through the connection held by
 * DbAccessBase, and every query joins the transaction the caller passes in. LoadTaskSet fills a
 * Dialogs.z for a parent document. BuildTaskSet turns the rows of such a set into a new
 * App.Dialogs2.A for a user document, which SaveTaskSet then inserts through a data adapter.
 * CreateAppointments walks a Dialogs.z as well: it computes a due date per row from the
 * procedure's dates with CalcAppointmentDate and ShiftDate, and inserts one appointment for each
 * row that yields a usable date. Inside each try block, a failure is rethrown as a plain Exception
 * with a StringTable message, and the original is kept as the inner exception.
 */
namespace App.Persistence {
    using GARTARO.DBHelpers;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Text;
    using GARTARO.Domain;
    using OBVEVO.Domain.Procedures;
    using Newtonsoft.Json;
    using AmaCore;
    using App.Dialogs2;
    using App.DocumentScanning;
    using App.Quarters;
    using App.Resources;

    /// <summary>
    /// Keeps no state beyond the connection given to the base class. No method here opens, commits,
    /// rolls back or closes anything, so connection and transaction lifetimes stay with the caller.
    /// </summary>
    class AppointmentRepository : DbAccessBase {

        public AppointmentRepository(IDbConnection cnn) :
            base(cnn) {
            // Пустой код
        }

        /// <summary>
        /// Runs a query with one Guid parameter, parentDocumentId, and fills a new Dialogs.z. The
        /// table mapping renames the adapter's source table so that its rows land in the typed
        /// set's table. An empty result gives a set with no rows, not null.
        /// </summary>
        public Dialogs.z LoadTaskSet(Guid parentDocumentId, IDbTransaction transaction) {
            string strSQL = StringTable.cza();

            try {
                using (IDbCommand cmd = connection.CreateCommand()) {
                    cmd.CommandText = strSQL;
                    cmd.Parameters.Add(this.AddParameter(cmd, StringTable.VX(), DbType.Guid, parentDocumentId));
                    cmd.Transaction = transaction;
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(connection);
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.aRP());
                    adapter.SelectCommand = cmd;
                    Dialogs.z retValue = new Dialogs.z();
                    adapter.Fill(retValue);
                    return retValue;
                }
            } catch (Exception ex) {
                // Any failure, whether in the query, the parameter or Fill, surfaces with this
                // message, and the provider's exception is kept as InnerException.
                throw new Exception(StringTable.ECy(), ex);
            }
        }

        /// <summary>
        /// Inserts the rows of a set such as the one BuildTaskSet returns. Only InsertCommand is
        /// set, so Update handles Added rows, and a row marked modified or deleted makes Update
        /// throw for lack of an UpdateCommand or DeleteCommand; that exception is wrapped below.
        /// </summary>
        public void SaveTaskSet(App.Dialogs2.A ds, IDbTransaction transaction) {
            var strSQL = new StringBuilder();
            strSQL.Append(StringTable.cRP());
            strSQL.Append(StringTable.cRr());
            strSQL.Append(StringTable.ECZ());
            strSQL.Append(StringTable.aki());
            strSQL.Append(StringTable.Cuc());
            strSQL.Append(StringTable.ECz());
            strSQL.Append(StringTable.EcA());
            strSQL.Append(StringTable.aB());
            try {
                using (IDbCommand cmd = connection.CreateCommand()) {
                    cmd.CommandText = strSQL.ToString();
                    cmd.Transaction = transaction;
                    // These parameters get size 0 and a second StringTable name but no value of
                    // their own, so the adapter has to fill them from each row during Update.
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.VW(), DbType.Guid, 0, StringTable.czc());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.Eca(), DbType.String, 0, StringTable.czu());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.cRt(), DbType.Boolean, 0, StringTable.czV());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.EcB(), DbType.DateTime, 0, StringTable.czv());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.Ecb(), DbType.DateTime, 0, StringTable.czW());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.cRU(), DbType.Boolean, 0, StringTable.czw());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.cRu(), DbType.Boolean, 0, StringTable.czX());
                    
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(connection);
                    adapter.InsertCommand = cmd;
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.aRq());
                    // Runs the insert once for each Added row, all inside the caller's
                    // transaction. An empty set sends no commands.
                    adapter.Update(ds);

                }
            } catch (Exception ex) {
                throw new Exception(StringTable.EcC(), ex);
            }
        }

        /// <summary>
        /// Reads one row from the same table and key column that AdditionalEmployeeData uses,
        /// matching procedureId, and maps it to a User. It returns null when no row matches. Column
        /// positions follow the fields array, so reordering that array breaks the ordinals read
        /// below.
        /// </summary>
        public User GetUser(Guid procedureId, IDbTransaction transaction) {
            string[] fields = new string[] { StringTable.adq(), StringTable.CachedString748(), StringTable.BeH(), StringTable.aii() };

            // The command is created before the try block, so a failure while building it escapes
            // without the wrapping message.
            IDbCommand command = DatabaseHelpers.CreateGuidCommandForColumns(connection, StringTable.cVd(), fields, StringTable.adq(), procedureId);
            try {
                User user = null;
                using (command) {
                    command.Transaction = transaction;
                    using (IDataReader reader = command.ExecuteReader()) {
                        if (reader.Read()) {
                            user = new User();
                            // Column 0 is the key the row was matched on, so it is read without a
                            // null check. The other columns leave their User properties at their
                            // defaults when they are NULL.
                            user.Id = reader.GetGuid(0);
                            if (!reader.IsDBNull(1))
                                user.ManagerId = reader.GetGuid(1);
                            if (!reader.IsDBNull(2))
                                user.Login = reader.GetString(2);
                            if (!reader.IsDBNull(3))
                                user.FullName = reader.GetString(3);
                        }
                    }
                }
                return user;
            } catch (Exception ex) {
                throw new Exception(StringTable.Ecc(), ex);
            }
        }

        /// <summary>
        /// Возвращает десериалзиованную вспомогательную информацию
        /// </summary>
        /// <param name="employeeId">Идентификатор сотрудника</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Десериализованная инфорация</returns>
        private Dictionary<string, object> AdditionalEmployeeData(Guid employeeId, IDbTransaction transaction) {
            // Stays null when no row matches or the column is NULL, and
            // SendToGoogleCalendarEnabled treats null as disabled.
            Dictionary<string, object> retValue = null;
            string[] fields = new string[] { StringTable.cVE() };

            IDbCommand command = DatabaseHelpers.CreateGuidCommandForColumns(connection, StringTable.cVd(), fields, StringTable.adq(), employeeId);
            try {
                using (command) {
                    command.Transaction = transaction;
                    using (IDataReader reader = command.ExecuteReader()) {
                        // Only the first row is read. The column must hold a JSON object:
                        // malformed JSON throws from DeserializeObject and is wrapped below.
                        // Json.NET returns whole numbers as long and nested objects as JObject
                        // values.
                        if (reader.Read()) {
                            if (!reader.IsDBNull(0))
                                retValue = JsonConvert.DeserializeObject<Dictionary<string, object>>(reader.GetString(0));
                        }
                    }
                }
                return retValue;
            } catch (Exception ex) {
                throw new Exception(StringTable.EcD(), ex);
            }
        }

        /// <summary>
        /// Reads the employee's extra data once and applies the resulting calendar flag to every
        /// appointment, then handles the rows of docSettings.A in order. A failure on any row stops
        /// the loop and is wrapped, while appointments already inserted remain in the transaction,
        /// so commit or rollback is the caller's decision. A null employee fails at employee.Id and
        /// is wrapped the same way.
        /// </summary>
        public void CreateAppointments(CourtProcedureInfo procedure, Dialogs.z docSettings, User employee, IDbTransaction transaction) {
            try {
                Dictionary<string, object> additionalEmployeeData = this.AdditionalEmployeeData(employee.Id, transaction);
                bool sendToGoogleCalendar = this.SendToGoogleCalendarEnabled(additionalEmployeeData);

                foreach (Dialogs.z.gfe row in docSettings.A) {
                    this.CreateAppointment(procedure, row, employee, sendToGoogleCalendar, transaction);
                }
            } catch (Exception ex) {
                throw new Exception(StringTable.Ecd(), ex);
            }
        }

        /// <summary>
        /// Rows whose D is 0 or whose v() returns true are skipped before any date work. This is
        /// the same test CalcAppointmentDate uses for its default-date path, so that path is never
        /// reached from here.
        /// </summary>
        private void CreateAppointment(CourtProcedureInfo procedure, Dialogs.z.gfe principalProcedureResult, User employee, bool sendToGoogleCalendar, IDbTransaction transaction) {
            if (principalProcedureResult.D == 0 || principalProcedureResult.v())
                return;

            // No default date is passed, so a row whose selector matches no branch, or whose
            // source date is empty, comes back as DateTime.MinValue.
            DateTime? appointmentDate = this.CalcAppointmentDate(procedure, principalProcedureResult);

            // When the source date is missing, CalcAppointmentDate returns default(DateTime).
            // IsEmptyDate treats that value and 1900-01-01 as empty, so neither reaches the
            // insert below.
            if (this.IsEmptyDate(appointmentDate))
                return;

            Appointment appointment = new Appointment();
            // Each call generates a new id and nothing checks for an existing appointment, so
            // running CreateAppointments twice over the same rows inserts a second set of
            // appointments.
            appointment.ID = Guid.NewGuid();
            // The employee is recorded as both author and, further down, assignee.
            appointment.AuthorID = employee.Id;
            appointment.Description = principalProcedureResult.d;
            appointment.ShortDescription = principalProcedureResult.b;
            appointment.ManProcID = procedure.ManProcId;
            // procedure.Debtor must be non-null; a null debtor throws here and CreateAppointments
            // wraps the exception.
            appointment.DebtorID = procedure.Debtor.Id;
            appointment.Notes = string.Empty;
            appointment.LawText = principalProcedureResult.C;
            appointment.Done = false;
            appointment.Type = 1;
            appointment.Debtor = procedure.Debtor.ShortName;
            appointment.Tag = principalProcedureResult.c;
            appointment.Priority = 0;
            appointment.RefID = principalProcedureResult.A;
            appointment.AppointmentDate = appointmentDate.Value;
            appointment.Casenumber = procedure.OrderNumber;
            appointment.TaskStatus = 1;
            appointment.AssigneeId = employee.Id;
            appointment.SendToGoogleCalendar = sendToGoogleCalendar;

            // The history starts with a single entry stamped with local time and the employee's
            // login, and it is stored in Histories as a JSON array string.
            List<TaskHistoryItem> history = new List<TaskHistoryItem>();
            history.Add(new TaskHistoryItem() { TaskDate = DateTime.Now, Descr = StringTable.cVF(), UserName = employee.Login });
            appointment.Histories = JsonConvert.SerializeObject(history);

            // Fields not set above, such as GoogleEventId, Url, Address, HearingPlace and
            // AppointmentEndDate, keep their defaults but are still written by InsertAppointment.
            this.InsertAppointment(appointment, transaction);
        }

        /// <summary>
        /// Возвращает отправлять ли событие в гугл календарь в соответсвиии с доп. информацией
        /// </summary>
        /// <param name="employeeOpts">Дополнительная информация о операторе</param>
        /// <returns>Отправлять ли событие в гугл календарь</returns>
        private bool SendToGoogleCalendarEnabled(Dictionary<string, object> employeeOpts) {
            // Null data or a missing key means false. Convert.ToBoolean accepts a bool, a string
            // such as "true" or "False", or a number, where nonzero counts as true, so a JSON 1
            // enables the flag. A string such as "yes" throws FormatException, which
            // CreateAppointments wraps.
            return employeeOpts != null && employeeOpts.ContainsKey(StringTable.vk()) && Convert.ToBoolean(employeeOpts[StringTable.vk()]);
        }

        /// <summary>
        /// Inserts one appointment using command text assembled from StringTable fragments and 26
        /// typed parameters, one per column written. Dates, strings, RefID, Priority and Tag go
        /// through DatabaseHelpers.ToDbValue. The ids, the boolean flags, Type, TaskStatus and
        /// Histories are passed as they are.
        /// </summary>
        private void InsertAppointment(Appointment appointment, IDbTransaction transaction) {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.crD());
            sql.Append(StringTable.crd());
            sql.Append(StringTable.crE());
            sql.Append(StringTable.cre());
            sql.Append(StringTable.crF());
            sql.Append(StringTable.crf());
            sql.Append(StringTable.crG());
            sql.Append(StringTable.crg());
            sql.Append(StringTable.bFy());
            sql.Append(StringTable.crH());
            sql.Append(StringTable.crh());
            sql.Append(StringTable.crI());
            sql.Append(StringTable.cri());
            sql.Append(StringTable.crJ());
            sql.Append(StringTable.crj());
            sql.Append(StringTable.crK());

            try {
                using (IDbCommand cmd = connection.CreateCommand()) {
                    cmd.CommandText = sql.ToString();
                    cmd.Transaction = transaction;
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.vT(), DbType.Guid, appointment.ID);
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.bFT(), DbType.Guid, appointment.AuthorID);
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.LocalText680(), DbType.Guid, appointment.DebtorID);
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.LocalText649(), DbType.Guid, appointment.ManProcID);
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.crk(), DbType.DateTime, DatabaseHelpers.ToDbValue(appointment.AppointmentDate));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.crL(), DbType.String, DatabaseHelpers.ToDbValue(appointment.ShortDescription));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.aCA(), DbType.String, DatabaseHelpers.ToDbValue(appointment.Description));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.crl(), DbType.Boolean, appointment.Done);
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.crM(), DbType.String, DatabaseHelpers.ToDbValue(appointment.LawText));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.CHI(), DbType.String, DatabaseHelpers.ToDbValue(appointment.Notes));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.abD(), DbType.Int32, appointment.Type);
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.crm(), DbType.String, DatabaseHelpers.ToDbValue(appointment.Debtor));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.vU(), DbType.Guid, DatabaseHelpers.ToDbValue(appointment.RefID));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.VY(), DbType.Int32, DatabaseHelpers.ToDbValue(appointment.Priority));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.akr(), DbType.Int32, DatabaseHelpers.ToDbValue(appointment.Tag));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.crN(), DbType.String, DatabaseHelpers.ToDbValue(appointment.GoogleEventId));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.Wk(), DbType.Boolean, appointment.SendToGoogleCalendar);
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.crn(), DbType.DateTime, DatabaseHelpers.ToDbValue(appointment.AppointmentEndDate));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.crO(), DbType.DateTime, DatabaseHelpers.ToDbValue(appointment.UpdatedDate));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.Wf(), DbType.Boolean, appointment.IsUnread);
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.cro(), DbType.String, DatabaseHelpers.ToDbValue(appointment.Url));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.CpU(), DbType.String, DatabaseHelpers.ToDbValue(appointment.Address));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.crP(), DbType.String, DatabaseHelpers.ToDbValue(appointment.HearingPlace));
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.crp(), DbType.Int32, appointment.TaskStatus);
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.crQ(), DbType.String, appointment.Histories);
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.crq(), DbType.Guid, appointment.AssigneeId);

                    // Sends exactly one insert; the affected-row count it returns is ignored.
                    cmd.ExecuteNonQuery();
                }
            } catch (Exception ex) {
                throw new Exception(StringTable.crR(), ex);
            }
        }

        /// <summary>
        /// Runs a scalar query keyed on documentID and returns the first column of the first row.
        /// It returns Guid.Empty when DatabaseHelpers.IsNull reports that scalar as null. The
        /// unboxing cast needs the value to come back as a Guid; any other type throws
        /// InvalidCastException, which is wrapped below.
        /// </summary>
        public Guid FindManagerId(Guid documentID, IDbTransaction transaction) {
            string strSQL = StringTable.cPz();
            try {
                using (IDbCommand cmd = connection.CreateCommand()) {
                    cmd.CommandText = strSQL;
                    cmd.Transaction = transaction;
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.LocalText649(), DbType.Guid, documentID);
                    object val = cmd.ExecuteScalar();
                    if (!DatabaseHelpers.IsNull(val))
                        return (Guid)val;
                    else
                        return Guid.Empty;
                }
            } catch (Exception ex) {
                throw new Exception(StringTable.EcE(), ex);
            }
        }

        /// <summary>
        /// Builds the set in memory without touching the database. Each row of procedure.A yields
        /// one new row, with the source row's A copied into a, userDocID placed in A, and the three
        /// flags b, D and d set false. An empty source gives an empty set, which SaveTaskSet can
        /// take as is.
        /// </summary>
        public App.Dialogs2.A BuildTaskSet(Dialogs.z procedure, Guid userDocID) {
            App.Dialogs2.A retValue = new App.Dialogs2.A();

            foreach (Dialogs.z.gfe row in procedure.A) {
                App.Dialogs2.A.gfi newRow = retValue.amds.f();

                newRow.a = row.A;
                newRow.A = userDocID;
                newRow.h();
                newRow.e();
                newRow.b = false;
                newRow.D = false;
                newRow.d = false;
                newRow.g();

                retValue.amds.A(newRow);
            }

            return retValue;
        }

        /// <summary>
        /// Chooses a source date from the procedure by comparing procRes.H with StringTable values.
        /// It then shifts that date by procRes.g months and procRes.G days, counting working days
        /// when procRes.I is true. When no branch matches or the chosen source is empty, the result
        /// is DateTime.MinValue rather than null, unless defaultAppDate holds a non-empty date.
        /// Date strings go through Convert.ToDateTime with the current culture, so an unparsable
        /// string throws FormatException.
        /// </summary>
        private DateTime? CalcAppointmentDate(CourtProcedureInfo procedure, Dialogs.z.gfe procRes, DateTime? defaultAppDate = null) {
            // Rows with D equal to 0 or v() true get only the default date, or null when there is
            // none.
            if (procRes.D == 0 || procRes.v()) {
                if (!this.IsEmptyDate(defaultAppDate))
                    return defaultAppDate.Value;
                return new Nullable<DateTime>();
            }
            string dt = procRes.H;
            string moveSign = string.Empty;
            if (!procRes.w())
                moveSign = procRes.h;
            
            DateTime dateValue = default(DateTime);
            if (dt == StringTable.vM()) {
                // This branch is skipped only when both strings are empty. DateResolution takes
                // precedence, so when both are set, OrderDate is ignored.
                if (!(string.IsNullOrEmpty(procedure.OrderDate)
                    && string.IsNullOrEmpty(procedure.DateResolution))) {
                    DateTime dateValueText2 = !string.IsNullOrEmpty(procedure.DateResolution) ? Convert.ToDateTime(procedure.DateResolution) : Convert.ToDateTime(procedure.OrderDate);
                    dateValue = this.ShiftDate(dateValueText2, moveSign, procRes.g, procRes.G, procRes.I);
                }
            } else if (dt == StringTable.vm() || dt == StringTable.vn()) {
                // Two selector values share this branch, and both use OrderDate alone.
                if (!string.IsNullOrEmpty(procedure.OrderDate)) {
                    DateTime dateValueText = Convert.ToDateTime(procedure.OrderDate);
                    dateValue = this.ShiftDate(dateValueText, moveSign, procRes.g, procRes.G, procRes.I);
                }
            } else if (dt == StringTable.vO()) {
                // Emptiness is tested on the NextSessionDate string, but the date itself is taken
                // from NextSessionDateTime.
                if (!string.IsNullOrEmpty(procedure.NextSessionDate)) {
                    DateTime dateValueText = procedure.NextSessionDateTime;
                    dateValue = this.ShiftDate(dateValueText, moveSign, procRes.g, procRes.G, procRes.I);
                }
            } else if (dt == StringTable.vo()) {
                if (!string.IsNullOrEmpty(procedure.FinishDate)) {
                    DateTime dateValueText = Convert.ToDateTime(procedure.FinishDate);
                    dateValue = this.ShiftDate(dateValueText, moveSign, procRes.g, procRes.G, procRes.I);
                }
            }
            // MinValue here means no branch produced a date. A shifted result that happens to be
            // 1900-01-01 is not replaced here, but CreateAppointment later rejects it through
            // IsEmptyDate.
            if (dateValue == DateTime.MinValue && !this.IsEmptyDate(defaultAppDate))
                dateValue = defaultAppDate.Value;
            
            return dateValue;
        }

        /// <summary>
        /// Moves the date backward when sgnStr equals StringTable.vs() and forward otherwise,
        /// months first and days second. For example, going forward with monthCnt 2, dayCnt 10 and
        /// isWorkDay false adds two months and then ten calendar days; going backward with the same
        /// numbers subtracts both. AddMonths clamps to the end of the month, so the 31st moved one
        /// month into a 30-day month lands on the 30th.
        /// </summary>
        private DateTime ShiftDate(DateTime date, string sgnStr, int monthCnt, int dayCnt, bool isWorkDay) {
            int movSign = 1;
            DateTime result = date;
            // The calendar for working-day shifts is built on every call from the active folder
            // that AppConfig.k() returns.
            PeriodCalendar calendar = new PeriodCalendar(AppConfig.k().ActiveFolder());

            if (sgnStr == StringTable.vs()) {
                movSign = -1;
            }

            // A monthCnt of zero or less leaves the month unchanged; only the sign string reverses
            // the direction.
            if (monthCnt > 0) {
                result = result.AddMonths(monthCnt * movSign);
            }

            // Working-day counting is delegated to the calendar: SubtractDays for backward shifts
            // and AddDays2 for forward ones. Which days get skipped therefore depends on that
            // calendar's data.
            if (isWorkDay) {
                if (movSign < 0) {
                    result = calendar.SubtractDays(result, dayCnt * movSign);
                } else {
                    result = calendar.AddDays2(result, dayCnt);
                }

                return result;
            } else {
                // Plain calendar days: with dayCnt 3, a backward shift gives the date minus three
                // days, and a forward shift gives the date plus three.
                return result.AddDays(dayCnt * movSign);
            }
        }

        /// <summary>
        /// Null counts as empty; for a value, the DateTime overload decides.
        /// </summary>
        private bool IsEmptyDate(DateTime? dtValue) {
            if (!dtValue.HasValue)
                return true;
            return this.IsEmptyDate(dtValue.Value);
        }

        private bool IsEmptyDate(DateTime dtValue) {
            // Exactly 1900-01-01 00:00 and DateTime.MinValue count as empty.
            DateTime compareDT = new DateTime(1900, 1, 1);
            if (dtValue == DateTime.MinValue || DateTime.Compare(dtValue, compareDT) == 0)
                return true;
            return false;
        }

    }
}
