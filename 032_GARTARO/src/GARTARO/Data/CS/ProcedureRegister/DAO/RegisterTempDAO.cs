/*
 * Stores and edits temporary debtor and procedure records: it inserts Deptor and ManagerProcedure
 * rows under new GUIDs, finds existing debtors by name and INN, reads procedure and debtor rows
 * back into court info models, overwrites them with fuller data, sets consent and exchange flags,
 * and deletes temporary rows. Each method builds its SQL with a StringBuilder and runs one command
 * on the inherited _connection, with values bound through CreateParameter. The name column is
 * written bare for Npgsql connections and in brackets for the others. Write methods take a
 * transaction owned by the caller, so several calls can be committed or rolled back together,
 * while the lookups run without one. Each method that touches the database rethrows any error as a
 * new Exception with a Russian message and the original as inner exception.
 */
using System;
using System.Data;
using GARTARO.Data.CS.ProcedureRegister.Model;
using OBVEVO.Data;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Procedures;

namespace GARTARO.Data.CS.ProcedureRegister.DAO
{
    /// <summary>
    /// Adds no connection handling of its own: it relies on RegisterDAO for _connection and
    /// CreateParameter and never opens, closes or disposes the connection.
    /// </summary>
    public sealed class RegisterTempDAO : RegisterDAO
    {
        /// <summary>
        /// Age threshold used in UpdateDebtor when debtor.Sex is true; an age of 65 or more marks
        /// the debtor as pensioner and not employable.
        /// </summary>
        private long sexЖ = 65;
        /// <summary>
        /// Age threshold used in UpdateDebtor when debtor.Sex is false; an age of 63 or more marks
        /// the debtor as pensioner and not employable.
        /// </summary>
        private long sexМ = 63;

        /// <summary>
        /// Used only by UpdateDebtor, to log identifying debtor fields before the update runs.
        /// </summary>
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(RegisterTempDAO));

        /// <summary>
        /// Hands the connection to the base class; every method here uses that same connection, so
        /// calls made through one instance share it.
        /// </summary>
        public RegisterTempDAO(IDbConnection connection)
            : base(connection)
        { }

        /// <summary>
        /// Добавление новой записи о временном должнике
        /// </summary>
        /// <param name="tempDebtor">Временный должник</param>
        /// <returns>Идентификатор должника</returns>
        public Guid CreateTempDebtor(IDbTransaction trans, TempDebtor tempDebtor)
        {
            // Inserts only the five identifying columns; the remaining debtor columns are filled
            // later by UpdateDebtor.
            var sql = new System.Text.StringBuilder();

            sql.Append("INSERT INTO ");
            sql.Append("Deptor ");
            // PostgreSQL does not accept square-bracket identifier quoting, so the Npgsql branch
            // writes the column bare while the other branch brackets it.
            if (Common.IsNpgsqlConnection(_connection))
                sql.Append("(deptor_id, fullname, name, manager_type, inn) ");
            else
                sql.Append("(deptor_id, fullname, [name], manager_type, inn) ");
            sql.Append("VALUES (@deptor_id, @fullname, @name, @manager_type, @inn)");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.Transaction = trans;
                    command.CommandText = sql.ToString();

                    // The id is generated on the client and written into tempDebtor before the
                    // insert, so the caller's object carries it; if the insert then fails, the
                    // object keeps a GUID that was never stored.
                    tempDebtor.Id = Guid.NewGuid();

                    command.Parameters.Add(CreateParameter(command, "@deptor_id", DbType.Guid, tempDebtor.Id));
                    command.Parameters.Add(CreateParameter(command, "@fullname", DbType.String, tempDebtor.FullName));
                    command.Parameters.Add(CreateParameter(command, "@name", DbType.String, tempDebtor.Name));
                    command.Parameters.Add(CreateParameter(command, "@manager_type", DbType.Int32, tempDebtor.ManagerType));
                    command.Parameters.Add(CreateParameter(command, "@inn", DbType.String, tempDebtor.Inn));

                    command.ExecuteNonQuery();
                }

                // Returns the same GUID that was assigned to tempDebtor.Id.
                return tempDebtor.Id;
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при создании временной записи о должнике", ex);
            }
        }

        /// <summary>
        /// Inserts a procedure row that links the given manager, procedure type, debtor and contact
        /// ids; nothing here checks that those ids exist.
        /// </summary>
        internal Guid InsertManagerProcedure(IDbTransaction trans, TempManagerProcedure tempManProc)
        {
            var sql = new System.Text.StringBuilder();

            sql.Append("INSERT INTO ");
            sql.Append("ManagerProcedure ");
            sql.Append("(manager_id, procedure_id, deptor_id, manproc_id, contact_id, ");
            sql.Append("procedure_start, procedure_finish, assigned_manager_date, ");
            sql.Append("closed, beginFoundation, appointFoundation, project_group_id) ");
            sql.Append("VALUES (");
            sql.Append("@manager_id, @procedure_id, @deptor_id, @manproc_id, @contact_id, ");
            sql.Append("@procedure_start, @procedure_finish, @assigned_manager_date, ");
            sql.Append("@closed, @beginFoundation, @appointFoundation, @project_group_id)");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.Transaction = trans;
                    command.CommandText = sql.ToString();

                    // As in CreateTempDebtor, the new manproc id is assigned to the caller's
                    // object first and is also the value returned.
                    tempManProc.Id = Guid.NewGuid();

                    command.Parameters.Add(CreateParameter(command, "@manager_id", DbType.Guid, tempManProc.ManagerId));
                    command.Parameters.Add(CreateParameter(command, "@procedure_id", DbType.Guid, tempManProc.ProcedureId));
                    command.Parameters.Add(CreateParameter(command, "@deptor_id", DbType.Guid, tempManProc.DebtorId));
                    command.Parameters.Add(CreateParameter(command, "@manproc_id", DbType.Guid, tempManProc.Id));
                    command.Parameters.Add(CreateParameter(command, "@contact_id", DbType.Guid, tempManProc.ContactId));
                    // The three dates are bound with DbType.Date; closed and the two foundation
                    // codes come straight from the temporary model.
                    command.Parameters.Add(CreateParameter(command, "@procedure_start", DbType.Date, tempManProc.ProcedureStart));
                    command.Parameters.Add(CreateParameter(command, "@procedure_finish", DbType.Date, tempManProc.ProcedureFinish));
                    command.Parameters.Add(CreateParameter(command, "@assigned_manager_date", DbType.Date, tempManProc.AssignedManagerDate));
                    command.Parameters.Add(CreateParameter(command, "@closed", DbType.Boolean, tempManProc.Closed));
                    command.Parameters.Add(CreateParameter(command, "@beginFoundation", DbType.Int16, tempManProc.BeginFoundation));
                    command.Parameters.Add(CreateParameter(command, "@appointFoundation", DbType.Int16, tempManProc.AppointFoundation));
                    command.Parameters.Add(CreateParameter(command, "@project_group_id", DbType.Int32, tempManProc.ProjectGroupId));

                    command.ExecuteNonQuery();
                }

                return tempManProc.Id;
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при создании временной записи о процедуре", ex);
            }
        }

        /// <summary>
        /// Проверка на существование дубликата должника по указанным ИНН и наименованию
        /// </summary>
        /// <param name="debtorName">Наименование должника</param>
        /// <param name="debtorInn">ИНН должника</param>
        /// <returns>Количество должников</returns>
        internal int CountDebtorsByInnAndName(string debtorName, string debtorInn)
        {
            // Counts rows whose name and INN both equal the arguments exactly; a count above zero
            // means a matching debtor already exists.
            var sql = new System.Text.StringBuilder();
            sql.Append("SELECT COUNT (*)  ");
            sql.Append("FROM Deptor ");
            if(Common.IsNpgsqlConnection(_connection))
                sql.Append("WHERE name = @name AND ");
            else
                sql.Append("WHERE [name] = @name AND ");

            sql.Append("inn = @inn");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    command.Parameters.Add(CreateParameter(command, "@name", DbType.String, debtorName));
                    command.Parameters.Add(CreateParameter(command, "@inn", DbType.String, debtorInn));

                    // PostgreSQL returns COUNT(*) as bigint, which arrives boxed as long and must
                    // be unboxed as long before narrowing, whereas SQL Server returns int and can
                    // be unboxed directly; unboxing a boxed long straight to int would throw
                    // InvalidCastException.
                    if (Common.IsNpgsqlConnection(_connection))
                    {
                        var count = (long)command.ExecuteScalar();
                        return (int)count;
                    }
                    else
                    {
                        return (int)command.ExecuteScalar();
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении количества должников по ИНН и наименованию", ex);
            }
        }

        /// <summary>
        /// Получает первую найденную запись о должнике по указанным ИНН и наименованию
        /// </summary>
        /// <param name="debtorName">Наименование должника</param>
        /// <param name="debtorInn">ИНН должника</param>
        /// <returns></returns>
        internal Guid GetDebtorIdByInnAndName(string debtorName, string debtorInn)
        {
            // There is no ORDER BY, so when several debtors share the name and INN, which one
            // counts as first is left to the database.
            var sql = new System.Text.StringBuilder();
            sql.Append("SELECT deptor_id  ");
            sql.Append("FROM Deptor ");
            if (Common.IsNpgsqlConnection(_connection))
                sql.Append("WHERE name = @name ");
            else
                sql.Append("WHERE [name] = @name ");

            sql.Append("AND inn = @inn");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    command.Parameters.Add(CreateParameter(command, "@name", DbType.String, debtorName));
                    command.Parameters.Add(CreateParameter(command, "@inn", DbType.String, debtorInn));

                    // ExecuteScalar returns null when no row matches, so the ?? turns not found
                    // into Guid.Empty; callers test for Guid.Empty rather than null.
                    return (Guid)(command.ExecuteScalar() ?? Guid.Empty);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении ID должника по ИНН и наименованию", ex);
            }
        }

        public CourtProcedureInfo GetProcedureInfo(Guid manProcId)
        {
            try
            {
                // Reads one procedure row by manproc_id, plus the contact id and the lastname of a
                // contact of the type bound in @type_id.
                var sql = new System.Text.StringBuilder();

                sql.Append("SELECT ");
                sql.Append("MP.manager_id, ");
                sql.Append("MP.procedure_id, ");
                sql.Append("MP.verdict_id, ");
                sql.Append("MP.procedure_start, ");
                sql.Append("MP.procedure_finish, ");
                sql.Append("MP.next_session_date, ");
                sql.Append("MP.judge_name, ");
                sql.Append("MP.proc_start_resolute, ");
                sql.Append("MP.contact_id, ");
                sql.Append("C.lastname ");
                sql.Append("FROM ManagerProcedure MP ");
                // The LEFT JOIN keeps the procedure row even when its contact is missing or is of
                // another type; in that case column 9 comes back NULL.
                sql.Append("LEFT JOIN (");
                sql.Append("SELECT contact_id, lastname FROM Contact ");
                sql.Append("WHERE type_id = @type_id");
                sql.Append(") C ");
                sql.Append("ON C.contact_id = MP.contact_id ");
                sql.Append("WHERE manproc_id = @manproc_id");

                // Created before the query, so when no row matches manProcId the method returns an
                // object with default values instead of throwing.
                var courtProcInfo = new CourtProcedureInfo();

                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    command.CreateParameter();
                    // This parameter is created through the CreateParameter overload without a
                    // DbType, unlike @manproc_id below.
                    command.Parameters.Add(CreateParameter(command, "@type_id", new Guid("00000002-0000-0000-0000-000000000000")));
                    command.Parameters.Add(CreateParameter(command, "@manproc_id", DbType.Guid, manProcId));

                    IDataReader reader = null;

                    using (reader = command.ExecuteReader())
                    {
                        // Every fetched row overwrites the same object, so if several rows came
                        // back the last one would win.
                        while (reader.Read())
                        {
                            courtProcInfo.ManagerId = reader.GetGuid(0);
                            courtProcInfo.ProcedureType = reader.GetGuid(1);
                            // OrderNumber is taken from verdict_id, the column that
                            // UpdateManagerProcedure later fills from OrderNumber.
                            courtProcInfo.OrderNumber = !reader.IsDBNull(2) ? reader.GetString(2) : null;
                            // Dates become strings through ToShortDateString, so their format
                            // follows the current culture.
                            courtProcInfo.OrderDate = !reader.IsDBNull(3) ? reader.GetDateTime(3).ToShortDateString() : null;
                            courtProcInfo.FinishDate = !reader.IsDBNull(4) ? reader.GetDateTime(4).ToShortDateString() : null;
                            // next_session_date is split into a date string plus hour and minute
                            // strings; a session at 14:05 gives "14" and "5", since the minute is
                            // not zero-padded.
                            courtProcInfo.NextSessionDate = !reader.IsDBNull(5) ? reader.GetDateTime(5).ToShortDateString() : null;
                            courtProcInfo.NextSessionTimeHours = !reader.IsDBNull(5) ? reader.GetDateTime(5).Hour.ToString() : null;
                            courtProcInfo.NextSessionTimeMinutes = !reader.IsDBNull(5) ? reader.GetDateTime(5).Minute.ToString() : null;
                            // A NULL judge becomes "" rather than null, so passing this object
                            // back to UpdateManagerProcedure writes judge_name as an empty string.
                            courtProcInfo.JudgeName = !reader.IsDBNull(6) ? reader.GetString(6) : "";

                            // CourtID stays Guid.Empty when contact_id is NULL, and
                            // UpdateManagerProcedure then leaves contact_id unchanged.
                            if (!reader.IsDBNull(8))
                                courtProcInfo.CourtID = reader.GetGuid(8);

                            if (!reader.IsDBNull(9))
                                courtProcInfo.CourtName = reader.GetString(9);
                        }
                    }
                }

                return courtProcInfo;
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при получении данных о процедуре по ID", ex);
            }
        }

        /// <summary>
        /// Получает информацию о должнике на основе его ID
        /// </summary>
        /// <param name="debtorId">ID должника</param>
        /// <returns></returns>
        public CourtDebtorInfo GetDebtorData(Guid debtorId)
        {
            try
            {
                // Selects the identifying fields and the first address block of a single debtor by
                // id.
                var sql = new System.Text.StringBuilder();
                sql.Append("SELECT ");
                sql.Append("deptor_id, ");
                sql.Append("inn, ");
                sql.Append("fullname, ");

                if(Common.IsNpgsqlConnection(_connection))
                    sql.Append("name, ");
                else
                    sql.Append("[name], ");

                sql.Append("snils, ");
                sql.Append("ogrn, ");
                sql.Append("category, ");
                sql.Append("post_index, ");
                sql.Append("region1, ");
                sql.Append("city, ");
                sql.Append("a_address ");
                sql.Append("FROM Deptor ");
                sql.Append("WHERE deptor_id = @deptor_id");

                // Returned with default values when no row matches debtorId, because fields are
                // only set inside the read loop.
                var courtDebtorInfo = new CourtDebtorInfo();

                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    command.Parameters.Add(CreateParameter(command, "@deptor_id", DbType.Guid, debtorId));

                    IDataReader reader = null;

                    using (reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            courtDebtorInfo.Id = reader.GetGuid(0);
                            // inn, fullname and name are read without a NULL check, so a NULL in
                            // any of them makes GetString throw, and the error surfaces wrapped
                            // below.
                            courtDebtorInfo.Inn = reader.GetString(1);
                            courtDebtorInfo.FullName = reader.GetString(2);
                            courtDebtorInfo.ShortName = reader.GetString(3);
                            // Optional columns map NULL to null.
                            courtDebtorInfo.Snils = !reader.IsDBNull(4) ? reader.GetString(4) : null;
                            courtDebtorInfo.Ogrn = !reader.IsDBNull(5) ? reader.GetString(5) : null;
                            courtDebtorInfo.Ogrnip = !reader.IsDBNull(5) ? reader.GetString(5) : null;
                            // The whole a_address string goes into Street; fed back into
                            // UpdateDebtor, GetAddressString returns it unchanged when House,
                            // Building, Housing and Office are empty.
                            courtDebtorInfo.Address = new Address() { PostIndex = !reader.IsDBNull(7) ? reader.GetString(7) : null, Subject = !reader.IsDBNull(8) ? reader.GetString(8) : null, City = !reader.IsDBNull(9) ? reader.GetString(9) : null, Street = !reader.IsDBNull(10) ? reader.GetString(10) : null };
                        }
                    }
                }

                return courtDebtorInfo;
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при получении данных о должнике по ID", ex);
            }
        }

        public Guid GetFirstContactId()
        {
            // Fetches the id of one contact whose type differs from the value bound in @type_id,
            // the same value GetProcedureInfo joins on, so the two methods split contacts by that
            // type.
            var sql = new System.Text.StringBuilder();

            // PostgreSQL limits rows with a trailing LIMIT, while the other branch uses SELECT
            // TOP.
            if (Common.IsNpgsqlConnection(_connection))
            {
                sql.Append("SELECT contact_id ");
                sql.Append("FROM ");
                sql.Append("Contact ");
                sql.Append("WHERE type_id <> @type_id ");
                sql.Append("LIMIT 1");
            }
            else
            {
                sql.Append("SELECT TOP 1 contact_id ");
                sql.Append("FROM ");
                sql.Append("Contact ");
                sql.Append("WHERE type_id <> @type_id");
            }

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    command.Parameters.Add(CreateParameter(command, "@type_id", new Guid("00000002-0000-0000-0000-000000000000")));
                    
                    // With no qualifying contact, ExecuteScalar returns null and unboxing it to
                    // Guid throws NullReferenceException, which is rethrown wrapped.
                    return (Guid)command.ExecuteScalar();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении первой записи из таблицы контрагентов", ex);
            }
        }

        /// <summary>
        /// Получает первого управляющего в таблице Manager
        /// </summary>
        /// <returns></returns>
        public Guid GetFirstManager()
        {
            // Takes whichever manager row the database returns first; there is no ordering or
            // filter.
            var sql = new System.Text.StringBuilder();

            if (Common.IsNpgsqlConnection(_connection))
            {
                sql.Append("SELECT manager_id ");
                sql.Append("FROM ");
                sql.Append("Manager LIMIT 1");
            }
            else
            {
                sql.Append("SELECT TOP 1 manager_id ");
                sql.Append("FROM ");
                sql.Append("Manager ");
            }

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();

                    // An empty Manager table makes ExecuteScalar return null, and the cast then
                    // throws, so this method never returns Guid.Empty.
                    return (Guid)command.ExecuteScalar();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении первой записи из таблицы управляющих", ex);
            }
        }

        /// <summary>
        /// Изменяет идентификатор АУ в записи о процедуре. Новый АУ может быть равен null.
        /// </summary>
        /// <param name="manProcId">Идентификатор записи о процедуре</param>
        /// <param name="managerId">Идентификатор АУ</param>
        internal void UpdateManagerProcedureManager(Guid manProcId, Guid managerId, IDbTransaction trans = null)
        {
            // Changes only manager_id for the given procedure row.
            var sql = new System.Text.StringBuilder();
            sql.Append("UPDATE  ");
            sql.Append("ManagerProcedure ");
            sql.Append("SET manager_id = @manager_id ");
            sql.Append("WHERE manproc_id = @manproc_id");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    // The transaction is optional here, unlike the other write methods; without it
                    // the command runs on its own.
                    if (trans != null)
                        command.Transaction = trans;

                    command.CommandText = sql.ToString();
                    command.Parameters.Add(CreateParameter(command, "@manager_id", DbType.Guid, managerId));
                    command.Parameters.Add(CreateParameter(command, "@manproc_id", DbType.Guid, manProcId));

                    // A manProcId that matches no row updates nothing and raises no error.
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при обновлении идентификатора АУ в записи о процедуре", ex);
            }
        }

        /// <summary>
        /// Joins Street, House, Building, Housing and Office with ", ", skipping empty parts; for
        /// example "Lenina", "5" and "12" as street, house and office give "Lenina, 5, 12".
        /// </summary>
        private string GetAddressString(Address address)
        {
            var sb = new System.Text.StringBuilder();

            sb.Append(string.IsNullOrEmpty(address.Street) ? "" : address.Street);
            sb.Append(string.IsNullOrEmpty(address.House) ? "" : ", " + address.House);
            sb.Append(string.IsNullOrEmpty(address.Building) ? "" : ", " + address.Building);
            sb.Append(string.IsNullOrEmpty(address.Housing) ? "" : ", " + address.Housing);
            sb.Append(string.IsNullOrEmpty(address.Office) ? "" : ", " + address.Office);

            // Trim strips only comma characters at the ends, so with an empty Street and House "5"
            // the result is " 5" with a leading space.
            return sb.ToString().Trim(new char[] { ',' });
        }

        /// <summary>
        /// Обновляет данные о должнике
        /// </summary>
        /// <param name="debtor">Информация о должнике</param>
        /// <param name="debtorId">ID должника</param>
        internal void UpdateDebtor(IDbTransaction trans, CourtDebtorInfo debtor, Guid debtorId)
        {
            // Overwrites almost every column of the debtor row from the CourtDebtorInfo, so fields
            // the caller leaves empty are written as empty or NULL.
            var sql = new System.Text.StringBuilder();

            sql.Append("UPDATE ");
            sql.Append("Deptor ");
            sql.Append("SET ");
            sql.Append("fullname = @fullname, ");
            
            // Same bracket rule as in CreateTempDebtor.
            if (Common.IsNpgsqlConnection(_connection))
                sql.Append("name = @name, ");
            else
                sql.Append("[name] = @name, ");

            sql.Append("inn = @inn, ");
            sql.Append("ogrn = @ogrn, ");
            sql.Append("snils = @snils, ");
            sql.Append("category = @category, ");
            sql.Append("post_index = @postIndex, ");
            // The second address block (post_index2, region2, city2, a_address2) is filled from
            // the same Address as the first, so both blocks end up equal.
            sql.Append("region1 = @region1, ");
            sql.Append("city = @city, ");
            sql.Append("a_address = @a_address, ");
            sql.Append("post_index2 = @postIndex2, ");
            sql.Append("region2 = @region2, ");
            sql.Append("city2 = @city2, ");
            sql.Append("a_address2 = @a_address2, ");
            sql.Append("sex = @sex, ");
            sql.Append("last_name = @lastName, ");
            sql.Append("first_name = @firstName, ");
            sql.Append("middle_name = @middleName, ");

            // is_pensioner and is_employable are set only when a birth date is given or the debtor
            // is a physical person; otherwise those columns keep their stored values. These
            // branches must match the parameter branches further down, or the command will
            // reference undefined parameters.
            if (!string.IsNullOrEmpty(debtor.DateBirth))
            {
                sql.Append("date_birth = @dateBirth, ");
                sql.Append("is_pensioner = @is_pensioner, ");
                sql.Append("is_employable = @is_employable, ");
            }
            else if(debtor.IsPhysical)
            {
                sql.Append("is_pensioner = @is_pensioner, ");
                sql.Append("is_employable = @is_employable, ");
            }

            sql.Append("place_birth = @placeBirth, ");
            sql.Append("passport_series = @passportSeries, ");
            sql.Append("passport_number = @passportNumber, ");
            sql.Append("passport_given = @passportGiven, ");
            sql.Append("passport_code = @passportCode, ");
            sql.Append("passport_date = @passportDate, ");
            sql.Append("json = @json, ");
            sql.Append("id_region = @id_region, ");
            sql.Append("id_region_fact = @id_region_fact, ");
            sql.Append("deregistred = @deregistred ");
            sql.Append("WHERE deptor_id = @debtor_id");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.Transaction = trans;
                    command.CommandText = sql.ToString();
                    command.Parameters.Add(CreateParameter(command, "@fullname", DbType.String, debtor.FullName));
                    command.Parameters.Add(CreateParameter(command, "@name", DbType.String, debtor.ShortName));
                    command.Parameters.Add(CreateParameter(command, "@inn", DbType.String, debtor.Inn));
                    command.Parameters.Add(CreateParameter(command, "@ogrn", DbType.String, Common.DbValue(debtor.Ogrn)));
                    command.Parameters.Add(CreateParameter(command, "@snils", DbType.String, Common.DbValue(debtor.Snils)));
                    // category gets the fixed physical-person label for physical persons and an
                    // empty string for everyone else.
                    command.Parameters.Add(CreateParameter(command, "@category", DbType.String, (debtor.IsPhysical ? "Физическое лицо" : "")));
                    // Common.DbValue wraps optional strings before binding, presumably turning
                    // absent values into a database-null form.
                    command.Parameters.Add(CreateParameter(command, "@postIndex", DbType.String, Common.DbValue(debtor.Address.PostIndex)));
                    command.Parameters.Add(CreateParameter(command, "@region1", DbType.String, Common.DbValue(debtor.Address.Subject)));
                    command.Parameters.Add(CreateParameter(command, "@city", DbType.String, Common.DbValue(debtor.Address.City)));
                    command.Parameters.Add(CreateParameter(command, "@a_address", DbType.String, GetAddressString(debtor.Address)));
                    command.Parameters.Add(CreateParameter(command, "@postIndex2", DbType.String, Common.DbValue(debtor.Address.PostIndex)));
                    command.Parameters.Add(CreateParameter(command, "@region2", DbType.String, Common.DbValue(debtor.Address.Subject)));
                    command.Parameters.Add(CreateParameter(command, "@city2", DbType.String, Common.DbValue(debtor.Address.City)));
                    command.Parameters.Add(CreateParameter(command, "@a_address2", DbType.String, GetAddressString(debtor.Address)));
                    // Sex is stored as a boolean and also picks the age threshold below: true
                    // selects sexЖ, false selects sexМ.
                    command.Parameters.Add(CreateParameter(command, "@sex", DbType.Boolean, debtor.Sex));
                    // Empty or null name parts are written as "" so these columns never receive
                    // NULL.
                    command.Parameters.Add(CreateParameter(command, "@lastName", DbType.String, (string.IsNullOrEmpty(debtor.LastName) ? "" : debtor.LastName)));
                    command.Parameters.Add(CreateParameter(command, "@firstName", DbType.String, (string.IsNullOrEmpty(debtor.FirstName) ? "" : debtor.FirstName)));
                    command.Parameters.Add(CreateParameter(command, "@middleName", DbType.String, (string.IsNullOrEmpty(debtor.MiddleName) ? "" : debtor.MiddleName)));

                    if (!string.IsNullOrEmpty(debtor.DateBirth))
                    {
                        // The birth date is bound as the raw string, without a DbType.
                        command.Parameters.Add(CreateParameter(command, "@dateBirth", debtor.DateBirth));

                        DateTime now = DateTime.Now;
                        // Convert.ToDateTime parses with the current culture; a string it cannot
                        // parse throws FormatException, and the update fails wrapped.
                        DateTime birthDate = Convert.ToDateTime(debtor.DateBirth);
                        // Subtracts one when this year's birthday has not arrived yet: birth month
                        // 6, day 15, today month 3 with a 65-year difference gives 64, which is
                        // below sexЖ, so a debtor with Sex true stays employable.
                        long age = now.Year - birthDate.Year - (now.Month < birthDate.Month || (now.Month == birthDate.Month && now.Day < birthDate.Day) ? 1 : 0);

                        // Both flags are always written as opposites; reaching the threshold gives
                        // is_pensioner true and is_employable false.
                        if ((debtor.Sex && age >= sexЖ) || (!debtor.Sex && age >= sexМ))
                        {
                            command.Parameters.Add(CreateParameter(command, "@is_pensioner", DbType.Boolean, true));
                            command.Parameters.Add(CreateParameter(command, "@is_employable", DbType.Boolean, false));
                        }
                        else
                        {
                            command.Parameters.Add(CreateParameter(command, "@is_pensioner", DbType.Boolean, false));
                            command.Parameters.Add(CreateParameter(command, "@is_employable", DbType.Boolean, true));
                        }
                    }
                    else if(debtor.IsPhysical)
                    {
                        command.Parameters.Add(CreateParameter(command, "@is_pensioner", DbType.Boolean, false));
                        command.Parameters.Add(CreateParameter(command, "@is_employable", DbType.Boolean, true));
                    }

                    command.Parameters.Add(CreateParameter(command, "@placeBirth", DbType.String, Common.DbValue(debtor.PlaceBirth)));
                    // debtor.Passport is dereferenced without a check, so it must be non-null even
                    // for debtors that are not physical persons.
                    command.Parameters.Add(CreateParameter(command, "@passportSeries", DbType.String, Common.DbValue(debtor.Passport.Series)));
                    command.Parameters.Add(CreateParameter(command, "@passportNumber", DbType.String, Common.DbValue(debtor.Passport.Id)));
                    command.Parameters.Add(CreateParameter(command, "@passportGiven", DbType.String, Common.DbValue(debtor.Passport.Issued)));
                    command.Parameters.Add(CreateParameter(command, "@passportCode", DbType.String, Common.DbValue(debtor.Passport.Code)));

                    // An empty passport date is bound as a typed DBNull, so the DateTime column is
                    // cleared; otherwise the string is passed through AddParameter.
                    if (string.IsNullOrEmpty(debtor.Passport.Date))
                        Common.AddTypedParameter(command, "@passportDate", DbType.DateTime, DBNull.Value);
                    else
                        Common.AddParameter(command, "@passportDate", debtor.Passport.Date);

                    // The json column is fully replaced by a DebtorPhysicalModel built from
                    // Deceased alone, so any other content stored there is overwritten.
                    command.Parameters.Add(CreateParameter(command, "@json", DbType.String, Newtonsoft.Json.JsonConvert.SerializeObject(new DebtorPhysicalModel(debtor.Deceased))));

                    // The region code string is bound as Int32 to both the registration and actual
                    // region columns; an empty code clears both.
                    if (!string.IsNullOrEmpty(debtor.Address.RegionCode))
                    {
                        command.Parameters.Add(CreateParameter(command, "@id_region", DbType.Int32, debtor.Address.RegionCode));
                        command.Parameters.Add(CreateParameter(command, "@id_region_fact", DbType.Int32, debtor.Address.RegionCode));
                    }
                    else
                    {
                        command.Parameters.Add(CreateParameter(command, "@id_region", DbType.Int32, DBNull.Value));
                        command.Parameters.Add(CreateParameter(command, "@id_region_fact", DbType.Int32, DBNull.Value));
                    }

                    command.Parameters.Add(CreateParameter(command, "@deregistred", DbType.Boolean, debtor.Deregistred));

                    command.Parameters.Add(CreateParameter(command, "@debtor_id", DbType.Guid, debtorId));

                    // Logged before execution, so the entry appears even when the update then
                    // fails.
                    log.InfoFormat("Обновление данных о должнике. Наименование: {0}, ИНН: {1}, ОГРН: {2}, СНИЛС: {3}", debtor.FullName, debtor.Inn, debtor.Ogrn, debtor.Snils);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при обновлении данных должника", ex);
            }
        }

        /// <summary>
        /// Обновляет данные о процедуре
        /// </summary>
        /// <param name="man">Информация о процедуре</param>
        internal void UpdateManagerProcedure(IDbTransaction trans, CourtProcedureInfo man)
        {
            // Columns with optional values are added to the SET list only when present, so absent
            // values keep what is stored. Each conditional SET fragment has a matching conditional
            // parameter below under the same test.
            var sql = new System.Text.StringBuilder();

            sql.Append("UPDATE  ");
            sql.Append("ManagerProcedure ");
            sql.Append("SET ");

            sql.Append("manager_id = @manager_id, ");
            sql.Append("procedure_id = @procedure_id, ");
            sql.Append("deptor_id = @deptor_id, ");
            sql.Append("procedure_start = @procedure_start, ");

            // The test is for null only, so an empty FinishDate string is still included and
            // bound.
            if (man.FinishDate != null)
                sql.Append("procedure_finish = @procedure_finish, ");

            // Guid.Empty, which is what GetProcedureInfo leaves when contact_id is NULL, keeps the
            // stored contact.
            if (man.CourtID != Guid.Empty)
                sql.Append("contact_id = @contact_id, ");

            // OrderDate feeds procedure_start, assigned_manager_date and managerfee_date alike.
            sql.Append("assigned_manager_date = @assigned_manager_date, ");
            // OrderNumber is written to both verdict_def_id and verdict_id.
            sql.Append("verdict_def_id = @verdict_def_id, ");
            sql.Append("verdict_id = @verdict_id, ");

            if (man.JudgeName != null)
                sql.Append("judge_name = @judge_name, ");

            if (!string.IsNullOrEmpty(man.NextSessionDate))
                sql.Append("next_session_date = @next_session_date, ");

            // The two resolution columns are always in the SET list; the parameters below bind
            // either DateResolution or DBNull, so an empty DateResolution clears them.
            sql.Append("proc_start_resolute = @proc_start_resolute, ");
            sql.Append("assigned_manager_resolute = @assigned_manager_resolute, ");
            sql.Append("managerfee = @managerfee, ");
            sql.Append("managerfee_date = @managerfee_date, ");
            sql.Append("beginFoundation = @beginFoundation, ");
            sql.Append("appointFoundation = @appointFoundation, ");
            sql.Append("closed = @closed, ");
            sql.Append("project_group_id = @project_group_id ");

            sql.Append("WHERE manproc_id = @manproc_id");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.Transaction = trans;

                    command.CommandText = sql.ToString();

                    command.Parameters.Add(CreateParameter(command, "@manager_id", DbType.Guid, man.ManagerId));
                    command.Parameters.Add(CreateParameter(command, "@procedure_id", DbType.Guid, man.ProcedureType));

                    // man.Debtor is dereferenced without a check, so it must be set before
                    // calling.
                    command.Parameters.Add(CreateParameter(command, "@deptor_id", DbType.Guid, man.Debtor.Id));

                    // Dates arrive as strings and are bound without a DbType, so their conversion
                    // is left to CreateParameter and the provider.
                    command.Parameters.Add(CreateParameter(command, "@procedure_start", man.OrderDate));

                    if (man.FinishDate != null)
                        command.Parameters.Add(CreateParameter(command, "@procedure_finish", man.FinishDate));

                    if (man.CourtID != Guid.Empty)
                        command.Parameters.Add(CreateParameter(command, "@contact_id", DbType.Guid, man.CourtID));

                    command.Parameters.Add(CreateParameter(command, "@assigned_manager_date", man.OrderDate));
                    command.Parameters.Add(CreateParameter(command, "@verdict_def_id", DbType.String, man.OrderNumber));
                    command.Parameters.Add(CreateParameter(command, "@verdict_id", DbType.String, man.OrderNumber));

                    if (man.JudgeName != null)
                        command.Parameters.Add(CreateParameter(command, "@judge_name", DbType.String, man.JudgeName));

                    if (!string.IsNullOrEmpty(man.NextSessionDate))
                        command.Parameters.Add(CreateParameter(command, "@next_session_date", man.NextSessionDate));

                    if (!string.IsNullOrEmpty(man.DateResolution))
                    {
                        command.Parameters.Add(CreateParameter(command, "@proc_start_resolute", man.DateResolution));
                        command.Parameters.Add(CreateParameter(command, "@assigned_manager_resolute", man.DateResolution));
                    }
                    else
                    {
                        command.Parameters.Add(CreateParameter(command, "@proc_start_resolute", DBNull.Value));
                        command.Parameters.Add(CreateParameter(command, "@assigned_manager_resolute", DBNull.Value));
                    }

                    command.Parameters.Add(CreateParameter(command, "@managerfee", man.Cost));
                    command.Parameters.Add(CreateParameter(command, "@managerfee_date", man.OrderDate));
                    command.Parameters.Add(CreateParameter(command, "@beginFoundation", DbType.Int16, man.BeginFoundationType));

                    // For the deceased-debtor procedure type appointFoundation repeats
                    // BeginFoundationType; for every other type it is set to the fixed
                    // Aforemention value.
                    if (man.ProcedureType == DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor))
                        command.Parameters.Add(CreateParameter(command, "@appointFoundation", DbType.Int16, man.BeginFoundationType));
                    else
                        command.Parameters.Add(CreateParameter(command, "@appointFoundation", DbType.Int16, OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Aforemention));

                    // closed is always written as false, so this update reopens a procedure that
                    // was marked closed.
                    command.Parameters.Add(CreateParameter(command, "@closed", DbType.Boolean, false));

                    command.Parameters.Add(CreateParameter(command, "@project_group_id", DbType.Int32, man.ProjectGroupId));

                    command.Parameters.Add(CreateParameter(command, "@manproc_id", DbType.Guid, man.ManProcId));

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при обновлении данных должника", ex);
            }
        }

        /// <summary>
        /// Обновление настроек согласия АУ с публичными офертами
        /// </summary>
        /// <param name="trans">Транзакция</param>
        /// <param name="bytVal">Значение, определяющее ресурсы для которых дается согласие</param>
        /// <param name="rm">Временные записи, содержащие ID АУ для которого выполняется обновление</param>
        internal void UpdateManagerConsent(IDbTransaction trans, byte bytVal, TempRecordsContainer rm)
        {
            // Sets the manager's consent flags for the manager id held in rm.
            var sql = new System.Text.StringBuilder();

            sql.Append("UPDATE  ");
            sql.Append("Manager ");
            sql.Append("SET ");
            sql.Append("is_accept_data_mart = @is_accept_data_mart, ");
            sql.Append("is_accept_access = @is_accept_access, ");
            sql.Append("is_accept_status = @is_accept_status ");
            sql.Append("WHERE manager_id = @manager_id");

            // bytVal acts as two bits: 1 gives data mart only, 2 gives access only, 3 gives both,
            // and 0 or any other value gives neither; the raw byte is also stored in
            // is_accept_status.
            bool isDataMart = (bytVal == 1 || bytVal == 3);
            bool isAccessAvailable = (bytVal == 2 || bytVal == 3);

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.Transaction = trans;

                    command.CommandText = sql.ToString();
                    command.Parameters.Add(CreateParameter(command, "@is_accept_data_mart", DbType.Boolean, isDataMart));
                    command.Parameters.Add(CreateParameter(command, "@is_accept_access", DbType.Boolean, isAccessAvailable));
                    command.Parameters.Add(CreateParameter(command, "@is_accept_status", DbType.Byte, bytVal));
                    command.Parameters.Add(CreateParameter(command, "@manager_id", DbType.Guid, rm.ManagerId));

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении данных о согласии АУ с публичными офертами", ex);
            }
        }

        /// <summary>
        /// Обновление настроек обмена в процедуре
        /// </summary>
        /// <param name="trans">Транзакция</param>
        /// <param name="bytVal">Значение, определяющее ресурсы для которых дается согласие</param>
        /// <param name="rm">Временные записи, содержащие ID процедуры для которой выполняется обновление</param>
        internal void UpdateDataExchangeParameters(IDbTransaction trans, byte bytVal, TempRecordsContainer rm)
        {
            // Applies the same consent value to the DataExchange row of the procedure held in rm.
            var sql = new System.Text.StringBuilder();

            sql.Append("UPDATE  ");
            sql.Append("DataExchange ");
            sql.Append("SET ");
            sql.Append("is_use_data_mart = @is_use_data_mart, ");
            sql.Append("is_use_access_available = @is_use_access_available, ");
            sql.Append("is_use_data_mart_report = @is_use_data_mart_report, ");
            sql.Append("is_use_data_mart_rtt = @is_use_data_mart_rtt, ");
            sql.Append("is_use_data_mart_km = @is_use_data_mart_km ");
            sql.Append("WHERE manproc_id = @manproc_id");

            // Same mapping as UpdateManagerConsent: 1 enables data mart, 2 enables access, 3
            // enables both, and other values enable neither.
            bool isDataMart = (bytVal == 1 || bytVal == 3);
            bool isAccessAvailable = (bytVal == 2 || bytVal == 3);

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.Transaction = trans;

                    command.CommandText = sql.ToString();
                    command.Parameters.Add(CreateParameter(command, "@is_use_data_mart", DbType.Boolean, isDataMart));
                    command.Parameters.Add(CreateParameter(command, "@is_use_access_available", DbType.Boolean, isAccessAvailable));
                    // The report, rtt and km flags all follow the data mart flag.
                    command.Parameters.Add(CreateParameter(command, "@is_use_data_mart_report", DbType.Boolean, isDataMart));
                    command.Parameters.Add(CreateParameter(command, "@is_use_data_mart_rtt", DbType.Boolean, isDataMart));
                    command.Parameters.Add(CreateParameter(command, "@is_use_data_mart_km", DbType.Boolean, isDataMart));
                    command.Parameters.Add(CreateParameter(command, "@manproc_id", DbType.Guid, rm.ManProcId));

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении данных о параметрах обмена по процедуре", ex);
            }
        }

        /// <summary>
        /// Изменяет идентификатор должника в записи о процедуре.
        /// </summary>
        /// <param name="manProcId">Идентификатор записи о процедуре</param>
        /// <param name="debtorId">Идентификатор должника</param>
        internal void UpdateManagerProcedureDebtor(IDbTransaction trans, Guid manProcId, Guid debtorId)
        {
            // Repoints a procedure row to another debtor and changes nothing else in the row.
            var sql = new System.Text.StringBuilder();

            sql.Append("UPDATE  ");
            sql.Append("ManagerProcedure ");
            sql.Append("SET deptor_id = @debtor_id ");
            sql.Append("WHERE manproc_id = @manproc_id");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.Transaction = trans;
                    command.CommandText = sql.ToString();
                    command.Parameters.Add(CreateParameter(command, "@debtor_id", DbType.Guid, debtorId));
                    command.Parameters.Add(CreateParameter(command, "@manproc_id", DbType.Guid, manProcId));

                    // No error is raised when manProcId matches no row.
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при обновлении идентификатора АУ в записи о процедуре", ex);
            }
        }

        /// <summary>
        /// Удаление временной записи о процедуре
        /// </summary>
        /// <param name="manProcId">Идентификатор процедуры</param>
        internal void DeleteManagerProcedure(IDbTransaction trans, Guid manProcId)
        {
            // Removes the procedure row with this id; a missing id deletes nothing and raises no
            // error.
            var sql = new System.Text.StringBuilder();
            sql.Append("DELETE ");
            sql.Append("FROM ManagerProcedure ");
            sql.Append("WHERE manproc_id = @manproc_id");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.Transaction = trans;
                    command.CommandText = sql.ToString();
                    command.Parameters.Add(CreateParameter(command, "@manproc_id", DbType.Guid, manProcId));

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при удалении временной записи о процедуре", ex);
            }
        }

        /// <summary>
        /// Удаление временной записи о должнике
        /// </summary>
        /// <param name="debtorId">Идентификатор должника</param>
        internal void DeleteDebtor(IDbTransaction trans, Guid debtorId)
        {
            // Removes the debtor row with this id, under the caller's transaction so it can be
            // undone together with earlier steps.
            var sql = new System.Text.StringBuilder();
            sql.Append("DELETE ");
            sql.Append("FROM Deptor ");
            sql.Append("WHERE deptor_id = @deptor_id");

            try
            {
                using (IDbCommand command = _connection.CreateCommand())
                {
                    command.Transaction = trans;
                    command.CommandText = sql.ToString();
                    command.Parameters.Add(CreateParameter(command, "@deptor_id", DbType.Guid, debtorId));

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при удалении временной записи о должнике", ex);
            }
        }

    }
}
