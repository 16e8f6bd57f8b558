/*
 * Reads and writes debtor rows and court-procedure rows over the IDbConnection held by the base
 * class. Each SQL statement is built from text fragments, and values are bound as named
 * parameters. Where the SQL dialect differs, the Postgres check on the connection picks an
 * alternative fragment, and CountMatches also unboxes its scalar differently. The insert, save,
 * flag, owner and delete methods attach the caller's IDbTransaction to their command
 * (UpdateLinkedIds only when one is given), so committing or rolling back stays with the caller,
 * while the getters and lookups run without a transaction. Each database method wraps any failure
 * in a plain Exception carrying a fixed message, with the original error as InnerException.
 */
using System;
using System.Data;
using App.Data4;
using App.Dialogs2;
using App.DocumentScanning;
using App.Resources;
using Dialogs;
using log4net;
using Newtonsoft.Json;

namespace App.Persistence
{
    /// <summary>
    /// Содержит методы для работы с должниками и судебными процедурами
    /// </summary>
    public sealed class CourtRepository : DbAccessBase
    {
        /// <summary>
        /// Возраст совершеннолетия для мужчин
        /// </summary>
        private long MajorityAgeMen = 65;

        /// <summary>
        /// Возраст совершеннолетия для женщин
        /// </summary>
        private long MajorityAgeWomen = 63;

        /// <summary>
        /// Поле для осуществления работы с логером
        /// </summary>
        private ILog _log = LogManager.GetLogger(typeof(CourtRepository));

        /// <summary>
        /// Создает объект соединения
        /// </summary>
        /// <param name="connection">Соединение, устанавливаемое с помощью строки подключения
        /// </param>
        public CourtRepository(IDbConnection connection) : base(connection)
        {
        }

        /// <summary>
        /// Добавляет запись должника
        /// </summary>
        /// <param name="transaction">Транзакция</param>
        /// <param name="debtor">Данные должника</param>
        /// <returns>Ид добавленной записи</returns>
        public Guid InsertIdentityRecord(IDbTransaction transaction, DebtorDraft debtor)
        {
            // The INSERT text is put together from fragments, and only the middle fragment depends
            // on the dialect. A change to one branch's text must be matched in the other branch
            // and in the five parameters bound below.
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            query.Append(StringTable.CpH());
            query.Append(StringTable.Edb());
            if (DatabaseHelpers.IsPostgres(connection))
            {
                query.Append(StringTable.EdC());
            }
            else
            {
                query.Append(StringTable.Edc());
            }
            query.Append(StringTable.EdD());

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    // Binding the caller's transaction makes this insert part of the caller's unit
                    // of work. Nothing here commits, so the row is kept only if the caller
                    // commits.
                    command.Transaction = transaction;
                    command.CommandText = query.ToString();

                    // A fresh Guid is written into the caller's DebtorDraft before execution, so
                    // the object keeps this new Id even when the insert then fails. The same value
                    // is bound as a parameter and returned.
                    debtor.Id = Guid.NewGuid();

                    command.Parameters.Add(AddParameter(command, StringTable.vf(), DbType.Guid, debtor.Id));
                    command.Parameters.Add(AddParameter(command, StringTable.CpS(), DbType.String, debtor.FullName));
                    command.Parameters.Add(AddParameter(command, StringTable.aAx(), DbType.String, debtor.Inn));
                    command.Parameters.Add(AddParameter(command, StringTable.EDq(), DbType.Int32, debtor.Category));
                    command.Parameters.Add(AddParameter(command, StringTable.acy(), DbType.String, debtor.ShortName));

                    command.ExecuteNonQuery();
                }

                return debtor.Id;
            }
            catch (Exception ex)
            {
                // Any error from building or running the command reaches the caller only as the
                // InnerException of this plain Exception, so callers that need provider details
                // must unwrap it.
                throw new Exception(StringTable.Edd(), ex);
            }
        }

        /// <summary>
        /// Добавляет запись процедуры
        /// </summary>
        /// <param name="transaction">Транзакция</param>
        /// <param name="details">Данные процедуры</param>
        /// <returns>Ид добавленной процедуры</returns>
        internal Guid InsertProcedureRecord(IDbTransaction transaction, ProcedureDetails details)
        {
            // Nine fragments with no dialect branch make up this statement, so the same text is
            // sent to every provider. The twelve parameters below must match the placeholders it
            // names.
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            query.Append(StringTable.CpH());
            query.Append(StringTable.EdE());
            query.Append(StringTable.Ede());
            query.Append(StringTable.EdF());
            query.Append(StringTable.Edf());
            query.Append(StringTable.Cuc());
            query.Append(StringTable.EdG());
            query.Append(StringTable.Edg());
            query.Append(StringTable.EdH());

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.Transaction = transaction;
                    command.CommandText = query.ToString();

                    // The procedure Id is generated here and overwrites any value already in
                    // details. It is bound under the literal name manProcId, while
                    // details.ManProcId goes into a separate parameter, so the two Guids travel in
                    // different parameters.
                    details.ProcedureId = Guid.NewGuid();

                    command.Parameters.Add(AddParameter(command, StringTable.CachedString746(), DbType.Guid, details.DebtorId));
                    command.Parameters.Add(AddParameter(command, StringTable.VX(), DbType.Guid, details.ContentKey));
                    // The vf name carries ManagerId in this statement, whereas the debtor methods
                    // bind a debtor Id under the same name, so what each name means follows each
                    // statement's own text.
                    command.Parameters.Add(AddParameter(command, StringTable.vf(), DbType.Guid, details.ManagerId));
                    command.Parameters.Add(AddParameter(command, "manProcId", DbType.Guid, details.ProcedureId));
                    command.Parameters.Add(AddParameter(command, StringTable.wK(), DbType.Guid, details.ManProcId));
                    // CreatedAt, UpdatedAt and SentAt are bound as DbType.Date. Document and
                    // AttachedDocument are bound as Int16, while Stage is bound as Int32.
                    command.Parameters.Add(AddParameter(command, StringTable.aMt(), DbType.Date, details.CreatedAt));
                    command.Parameters.Add(AddParameter(command, StringTable.aMu(), DbType.Date, details.UpdatedAt));
                    command.Parameters.Add(AddParameter(command, StringTable.aMW(), DbType.Date, details.SentAt));
                    command.Parameters.Add(AddParameter(command, StringTable.aib(), DbType.Boolean, details.IsActive));
                    command.Parameters.Add(AddParameter(command, StringTable.amG(), DbType.Int16, details.Document));
                    command.Parameters.Add(AddParameter(command, StringTable.amH(), DbType.Int16, details.AttachedDocument));
                    command.Parameters.Add(AddParameter(command, StringTable.cue(), DbType.Int32, details.Stage));

                    command.ExecuteNonQuery();
                }

                // The value returned is the newly generated ProcedureId, not details.ManProcId.
                return details.ProcedureId;
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.Cmn(), ex);
            }
        }

        /// <summary>
        /// Возвращает количество записей с заданными значениями
        /// </summary>
        /// <param name="shortName">Первое значение для поиска</param>
        /// <param name="inn">Второе значение для поиска</param>
        /// <returns>Количество найденных записей</returns>
        internal int CountMatches(string shortName, string inn)
        {
            // Counts Debtors rows that match the two values. The WHERE fragment differs by
            // dialect, and the scalar is converted differently below because the providers box
            // different numeric types.
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            query.Append(StringTable.Edh());
            query.Append("FROM Debtors ");
            if (DatabaseHelpers.IsPostgres(connection))
            {
                query.Append(StringTable.Edi());
            }
            else
            {
                query.Append(StringTable.EdJ());
            }
            query.Append(StringTable.Edj());

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    // No transaction is attached to this command, unlike the write methods of this
                    // class.
                    command.CommandText = query.ToString();

                    command.Parameters.Add(AddParameter(command, StringTable.aAx(), DbType.String, shortName));
                    command.Parameters.Add(AddParameter(command, StringTable.acy(), DbType.String, inn));

                    // Postgres returns COUNT as a boxed 64-bit value, so it is unboxed as long and
                    // then narrowed to int, while the other branch expects a boxed int. Unboxing
                    // needs the exact boxed type, so swapping these two casts would throw
                    // InvalidCastException, which the catch then wraps.
                    if (DatabaseHelpers.IsPostgres(connection))
                    {
                        return (int)(long)command.ExecuteScalar();
                    }

                    return (int)command.ExecuteScalar();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.EdK(), ex);
            }
        }

        /// <summary>
        /// Ищет Ид записи по заданным значениям
        /// </summary>
        /// <param name="shortName">Первое значение для поиска</param>
        /// <param name="inn">Второе значение для поиска</param>
        /// <returns>Ид найденной записи или пустой Ид</returns>
        internal Guid FindIdByKeys(string shortName, string inn)
        {
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            // Same pattern as CountMatches, but the selected value is an Id Guid, and the dialect
            // picks the WHERE fragment.
            query.Append(StringTable.Edk());
            query.Append("FROM Debtors ");
            if (DatabaseHelpers.IsPostgres(connection))
            {
                query.Append(StringTable.EdL());
            }
            else
            {
                query.Append(StringTable.Edl());
            }
            query.Append(StringTable.EcY());

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = query.ToString();

                    command.Parameters.Add(AddParameter(command, StringTable.aAx(), DbType.String, shortName));
                    command.Parameters.Add(AddParameter(command, StringTable.acy(), DbType.String, inn));

                    // ExecuteScalar gives null when no row matches, and that case is returned as
                    // Guid.Empty, so callers treat Guid.Empty as not found. When several rows
                    // match, ExecuteScalar takes the first column of the first row, so which Id
                    // comes back depends on row order.
                    object result = command.ExecuteScalar();
                    return result == null ? Guid.Empty : (Guid)result;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.Ecy(), ex);
            }
        }

        /// <summary>
        /// Возвращает процедуру суда
        /// </summary>
        /// <param name="id">Ид процедуры</param>
        /// <returns>Процедура суда</returns>
        public OBVEVO.Domain.Procedures.CourtProcedureInfo GetCourtProcedure(Guid id)
        {
            try
            {
                // The column list is written out literally here, while the rest of the statement
                // comes from fragments. Reader positions 0 to 9 below follow the order of this
                // SELECT, so adding or moving a column shifts every index after it.
                System.Text.StringBuilder query = new System.Text.StringBuilder();

                query.Append("SELECT ");
                query.Append("CP.Manager_ID, ");
                query.Append("CP.ProcedureType, ");
                query.Append("CP.OrderNumber, ");
                query.Append("CP.OrderDate, ");
                query.Append("CP.FinishDate, ");
                query.Append("CP.NextSessionDate, ");
                query.Append("CP.Judge, ");
                query.Append("C.Mention_CaseNumber, ");

                query.Append("C.Mention_Court_ID, ");
                query.Append("CRT.FullName ");

                query.Append(StringTable.CRz());
                query.Append(StringTable.CtH());
                query.Append(StringTable.EdR());
                query.Append(StringTable.cEv());
                query.Append(StringTable.Edr());
                query.Append(StringTable.EdS());
                query.Append(StringTable.amN());

                // The result object is created before the query runs. When no row matches, the
                // caller gets an instance with default values rather than null.
                OBVEVO.Domain.Procedures.CourtProcedureInfo courtProcedureInfo = new OBVEVO.Domain.Procedures.CourtProcedureInfo();

                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = query.ToString();
                    command.CreateParameter();
                    // Two parameters are bound. The id parameter receives a fixed Guid parsed from
                    // a StringTable value, and manProcId receives the procedure id passed in. If
                    // that text were not a valid Guid, new Guid would throw FormatException, which
                    // the catch wraps.
                    command.Parameters.Add(AddParameter(command, "id", new Guid(StringTable.cBJ())));
                    command.Parameters.Add(AddParameter(command, "manProcId", DbType.Guid, id));
                    IDataReader reader = null;
                    using (reader = command.ExecuteReader())
                    {
                        // Each row overwrites the fields, so when several rows come back the last
                        // one read wins. CourtID and CourtName keep an earlier row's value when
                        // the last row has NULL in those columns.
                        while (reader.Read())
                        {
                            courtProcedureInfo.ManagerId = reader.GetGuid(0);
                            courtProcedureInfo.ProcedureType = reader.GetGuid(1);
                            // ManagerId and ProcedureType are read without a DBNull check, so a
                            // NULL in either of them throws.
                            courtProcedureInfo.OrderNumber = !reader.IsDBNull(2) ? reader.GetString(2) : null;
                            // ToShortDateString formats with the current culture's short date
                            // pattern, so the stored text depends on the machine's culture, and
                            // the time of day is dropped.
                            courtProcedureInfo.OrderDate = !reader.IsDBNull(3) ? reader.GetDateTime(3).ToShortDateString() : null;
                            courtProcedureInfo.FinishDate = !reader.IsDBNull(4) ? reader.GetDateTime(4).ToShortDateString() : null;
                            courtProcedureInfo.NextSessionDate = !reader.IsDBNull(5) ? reader.GetDateTime(5).ToShortDateString() : null;
                            // The session time is taken from the same column 5 and split into hour
                            // and minute strings without zero padding, so a session at 9:05 gives
                            // "9" and "5".
                            courtProcedureInfo.NextSessionTimeHours = !reader.IsDBNull(5) ? reader.GetDateTime(5).Hour.ToString() : null;
                            courtProcedureInfo.NextSessionTimeMinutes = !reader.IsDBNull(5) ? reader.GetDateTime(5).Minute.ToString() : null;
                            // A NULL judge becomes an empty string, not null. SaveProcedure writes
                            // the judge whenever JudgeName is not null, so a procedure read here
                            // and saved back sends an empty judge value.
                            courtProcedureInfo.JudgeName = !reader.IsDBNull(6) ? reader.GetString(6) : "";

                            // Column 8 is the court id from the C alias and column 9 is the
                            // court's FullName. When a column is NULL its property keeps its
                            // default, and Guid.Empty for CourtID makes SaveProcedure leave out
                            // both its court fragment and its court parameter.
                            if (!reader.IsDBNull(8))
                            {
                                courtProcedureInfo.CourtID = reader.GetGuid(8);
                            }

                            if (!reader.IsDBNull(9))
                            {
                                courtProcedureInfo.CourtName = reader.GetString(9);
                            }
                        }
                    }
                }

                return courtProcedureInfo;
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при добавление процедуры суда", ex);
            }
        }

        /// <summary>
        /// Возвращает должника
        /// </summary>
        /// <param name="id">Ид должника</param>
        /// <returns>Должник</returns>
        public OBVEVO.Domain.Debtor.CourtDebtorInfo GetCourtDebtor(Guid id)
        {
            try
            {
                // After the literal SELECT, the column list comes from fragments, one of which
                // differs by dialect. The reader reads positions up to 10, so the fragment order
                // fixes what each index holds.
                System.Text.StringBuilder query = new System.Text.StringBuilder();

                query.Append("SELECT ");
                query.Append(StringTable.EdT());
                query.Append(StringTable.Cpi());
                query.Append(StringTable.Ckn());
                if (DatabaseHelpers.IsPostgres(connection))
                {
                    query.Append(StringTable.dkv());
                }
                else
                {
                    query.Append(StringTable.Edt());
                }
                query.Append(StringTable.EdU());
                query.Append(StringTable.CpJ());
                query.Append(StringTable.Edu());
                query.Append(StringTable.EdV());
                query.Append(StringTable.Edv());
                query.Append(StringTable.EdW());
                query.Append(StringTable.Edw());
                query.Append("FROM Debtors ");
                query.Append("WHERE Id = :id");

                OBVEVO.Domain.Debtor.CourtDebtorInfo debtorInfo = new OBVEVO.Domain.Debtor.CourtDebtorInfo();

                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = query.ToString();

                    // The WHERE clause uses a colon-prefixed :id placeholder, so this statement
                    // relies on the provider accepting that named-parameter form.
                    command.Parameters.Add(AddParameter(command, StringTable.vf(), DbType.Guid, id));

                    IDataReader reader = null;
                    using (reader = command.ExecuteReader())
                    {
                        // As in GetCourtProcedure, each row overwrites the fields, and an empty
                        // result returns the CourtDebtorInfo as first constructed.
                        while (reader.Read())
                        {
                            debtorInfo.Id = reader.GetGuid(0);
                            // Inn and the names are read with GetString and no DBNull check, so a
                            // NULL in any of them makes the whole read fail.
                            debtorInfo.Inn = reader.GetString(1);
                            debtorInfo.FullName = reader.GetString(2);
                            debtorInfo.ShortName = reader.GetString(3);
                            debtorInfo.Snils = !reader.IsDBNull(4) ? reader.GetString(4) : null;
                            debtorInfo.Ogrn = !reader.IsDBNull(5) ? reader.GetString(5) : null;
                            debtorInfo.Ogrnip = !reader.IsDBNull(5) ? reader.GetString(5) : null;
                            // The address is rebuilt with only PostIndex, Subject, City and
                            // Street. House, Building, Housing and Office stay unset, so passing
                            // this object to SaveDebtor makes CombineAddress produce the street
                            // alone.
                            debtorInfo.Address = new OBVEVO.Domain.Address.Address() { PostIndex = !reader.IsDBNull(7) ? reader.GetString(7) : null, Subject = !reader.IsDBNull(8) ? reader.GetString(8) : null, City = !reader.IsDBNull(9) ? reader.GetString(9) : null, Street = !reader.IsDBNull(10) ? reader.GetString(10) : null };
                        }
                    }
                }

                return debtorInfo;
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при добавление данных о должнике", ex);
            }
        }

        /// <summary>
        /// Возвращает Ид системного пользователя
        /// </summary>
        /// <returns>Ид пользователя</returns>
        public Guid GetSystemUserId()
        {
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            // Here the dialect decides the whole statement: Postgres gets five fragments and the
            // other provider four, and both share Clj and EdY. The id parameter below is bound in
            // both cases.
            if (DatabaseHelpers.IsPostgres(connection))
            {
                query.Append(StringTable.Edx());
                query.Append(StringTable.Clj());
                query.Append(StringTable.EdY());
                query.Append(StringTable.Edy());
                query.Append(StringTable.EdZ());
            }
            else
            {
                query.Append(StringTable.Edz());
                query.Append(StringTable.Clj());
                query.Append(StringTable.EdY());
                query.Append(StringTable.EEA());
            }

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = query.ToString();
                    // This is the same fixed Guid, parsed from StringTable.cBJ, that
                    // GetCourtProcedure binds as id.
                    command.Parameters.Add(AddParameter(command, "id", new Guid(StringTable.cBJ())));

                    // The scalar is unboxed straight to Guid, so a missing row (null) or a NULL
                    // value fails the cast. That failure is rethrown with this method's message
                    // instead of being returned as Guid.Empty, unlike FindIdByKeys.
                    return (Guid)command.ExecuteScalar();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.EEa(), ex);
            }
        }

        /// <summary>
        /// Возвращает Ид записи по умолчанию
        /// </summary>
        /// <returns>Ид записи</returns>
        public Guid GetDefaultRecordId()
        {
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            // This statement takes no parameters. The dialect picks the fragments around the
            // shared Clj fragment, and the result is unboxed to Guid as in GetSystemUserId, so an
            // empty result throws.
            if (DatabaseHelpers.IsPostgres(connection))
            {
                query.Append(StringTable.EEB());
                query.Append(StringTable.Clj());
                query.Append(StringTable.EEb());
            }
            else
            {
                query.Append(StringTable.EEC());
                query.Append(StringTable.Clj());
                query.Append(StringTable.EEc());
            }

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = query.ToString();

                    return (Guid)command.ExecuteScalar();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.EED(), ex);
            }
        }

        /// <summary>
        /// Обновляет связь процедуры и менеджера
        /// </summary>
        /// <param name="manProcId">Ид процедуры</param>
        /// <param name="managerId">Ид менеджера</param>
        /// <param name="transaction">Транзакция</param>
        internal void UpdateLinkedIds(Guid manProcId, Guid managerId, IDbTransaction transaction = null)
        {
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            query.Append(StringTable.EEd());
            query.Append(StringTable.EdE());
            query.Append(StringTable.EEE());
            query.Append(StringTable.amN());

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    // The transaction is optional here. With null, the command is left without one
                    // and the update runs outside any caller transaction.
                    if (transaction != null)
                    {
                        command.Transaction = transaction;
                    }

                    command.CommandText = query.ToString();

                    command.Parameters.Add(AddParameter(command, "managerId", DbType.Guid, managerId));
                    command.Parameters.Add(AddParameter(command, "manProcId", DbType.Guid, manProcId));

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка добавления связи менеджера и арбитражного управляющего", ex);
            }
        }

        /// <summary>
        /// Joins Street, House, Building, Housing and Office with ", " separators, skipping parts
        /// that are null or empty, then trims commas from both ends. For example, Street "S" and
        /// House "5" with the rest empty gives "S, 5". With Street empty and House "5", the text
        /// starts as ", 5" and the trim leaves " 5", because only commas are removed, not spaces.
        /// The address itself must not be null, or reading Street throws.
        /// </summary>
        private string CombineAddress(OBVEVO.Domain.Address.Address address)
        {
            System.Text.StringBuilder result = new System.Text.StringBuilder();
            result.Append(string.IsNullOrEmpty(address.Street) ? "" : address.Street);
            result.Append(string.IsNullOrEmpty(address.House) ? "" : ", " + address.House);
            result.Append(string.IsNullOrEmpty(address.Building) ? "" : ", " + address.Building);
            result.Append(string.IsNullOrEmpty(address.Housing) ? "" : ", " + address.Housing);
            result.Append(string.IsNullOrEmpty(address.Office) ? "" : ", " + address.Office);

            return result.ToString().Trim(new char[] { ',' });
        }

        /// <summary>
        /// Сохраняет должника
        /// </summary>
        /// <param name="transaction">Транзакция</param>
        /// <param name="debtor">Должник</param>
        /// <param name="debtorId">Ид должника</param>
        internal void SaveDebtor(IDbTransaction transaction, OBVEVO.Domain.Debtor.CourtDebtorInfo debtor, Guid debtorId)
        {
            // The UPDATE text is built from many fragments with one dialect branch. The birth-date
            // fragments further down are added under the same conditions as their parameters, so
            // the text and the parameter list must change together.
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            query.Append(StringTable.Cpa());
            query.Append(StringTable.Edb());
            query.Append(StringTable.CachedString16382());
            query.Append(StringTable.Cpb());
            if (DatabaseHelpers.IsPostgres(connection))
            {
                query.Append(StringTable.dlO());
            }
            else
            {
                query.Append(StringTable.EEF());
            }
            query.Append(StringTable.Cpc());
            query.Append(StringTable.CpD());
            query.Append(StringTable.EEf());
            query.Append(StringTable.EEG());
            query.Append(StringTable.EEg());
            query.Append(StringTable.EEH());
            query.Append(StringTable.EEh());
            query.Append(StringTable.EEI());
            query.Append(StringTable.EEi());
            query.Append(StringTable.cnw());
            query.Append(StringTable.cnX());
            query.Append(StringTable.cnx());
            query.Append(StringTable.EEJ());
            query.Append(StringTable.EEj());
            query.Append(StringTable.EEK());
            query.Append(StringTable.EEk());

            // There are three cases. With a birth date, its fragment and the two age-flag
            // fragments are added. With no date but a physical debtor, only the two flag fragments
            // are added. Otherwise none are added. The parameter block below repeats exactly this
            // branching.
            if (!string.IsNullOrEmpty(debtor.DateBirth))
            {
                query.Append(StringTable.EEL());
                query.Append(StringTable.EEl());
                query.Append(StringTable.EEM());
            }
            else if (debtor.IsPhysical)
            {
                query.Append(StringTable.EEl());
                query.Append(StringTable.EEM());
            }

            query.Append(StringTable.EEm());
            query.Append(StringTable.EEN());
            query.Append(StringTable.EEn());
            query.Append(StringTable.EEO());
            query.Append(StringTable.EEo());
            query.Append(StringTable.EEP());
            query.Append(StringTable.dlP());
            query.Append(StringTable.cny());
            query.Append(StringTable.EEp());
            query.Append(StringTable.EEQ());
            query.Append(StringTable.EEq());

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.Transaction = transaction;
                    command.CommandText = query.ToString();

                    command.Parameters.Add(AddParameter(command, StringTable.CpS(), DbType.String, debtor.FullName));
                    command.Parameters.Add(AddParameter(command, StringTable.aAx(), DbType.String, debtor.ShortName));
                    command.Parameters.Add(AddParameter(command, StringTable.acy(), DbType.String, debtor.Inn));
                    command.Parameters.Add(AddParameter(command, StringTable.aDM(), DbType.String, DatabaseHelpers.ToDbValue(debtor.Ogrn)));
                    command.Parameters.Add(AddParameter(command, StringTable.CFP(), DbType.String, DatabaseHelpers.ToDbValue(debtor.Snils)));
                    // For a physical debtor this parameter gets a value from StringTable, and
                    // otherwise an empty string, so it is never null.
                    command.Parameters.Add(AddParameter(command, StringTable.VG(), DbType.String, debtor.IsPhysical ? StringTable.aie() : ""));
                    // Post index, subject, city and the combined street text are each bound twice
                    // under different names, so the statement receives the same four address
                    // values twice. Both CombineAddress calls need debtor.Address to be non-null.
                    command.Parameters.Add(AddParameter(command, StringTable.EER(), DbType.String, DatabaseHelpers.ToDbValue(debtor.Address.PostIndex)));
                    command.Parameters.Add(AddParameter(command, StringTable.cbE(), DbType.String, DatabaseHelpers.ToDbValue(debtor.Address.Subject)));
                    command.Parameters.Add(AddParameter(command, StringTable.CFR(), DbType.String, DatabaseHelpers.ToDbValue(debtor.Address.City)));
                    command.Parameters.Add(AddParameter(command, StringTable.CFr(), DbType.String, CombineAddress(debtor.Address)));
                    command.Parameters.Add(AddParameter(command, StringTable.EEr(), DbType.String, DatabaseHelpers.ToDbValue(debtor.Address.PostIndex)));
                    command.Parameters.Add(AddParameter(command, StringTable.cbl(), DbType.String, DatabaseHelpers.ToDbValue(debtor.Address.Subject)));
                    command.Parameters.Add(AddParameter(command, StringTable.cbM(), DbType.String, DatabaseHelpers.ToDbValue(debtor.Address.City)));
                    command.Parameters.Add(AddParameter(command, StringTable.cbm(), DbType.String, CombineAddress(debtor.Address)));
                    command.Parameters.Add(AddParameter(command, StringTable.CFo(), DbType.Boolean, debtor.Sex));
                    // Name parts that are null or empty are sent as empty strings, so these three
                    // parameters never carry null.
                    command.Parameters.Add(AddParameter(command, StringTable.EES(), DbType.String, string.IsNullOrEmpty(debtor.LastName) ? "" : debtor.LastName));
                    command.Parameters.Add(AddParameter(command, StringTable.EEs(), DbType.String, string.IsNullOrEmpty(debtor.FirstName) ? "" : debtor.FirstName));
                    command.Parameters.Add(AddParameter(command, StringTable.EET(), DbType.String, string.IsNullOrEmpty(debtor.MiddleName) ? "" : debtor.MiddleName));

                    if (!string.IsNullOrEmpty(debtor.DateBirth))
                    {
                        command.Parameters.Add(AddParameter(command, StringTable.EEt(), debtor.DateBirth));

                        DateTime nowDate = DateTime.Now;
                        // Convert.ToDateTime parses with the current culture, so a birth-date
                        // string in a format that culture does not accept throws, and the catch
                        // wraps the error.
                        DateTime birthdayDate = Convert.ToDateTime(debtor.DateBirth);

                        // Age is computed in whole years: take the year difference minus one, then
                        // add one unless today's month and day fall before the birthday. For
                        // example, with a birthday on day 20 of month 5, today on day 10 of month
                        // 3, and the years 65 apart, this gives 65 - 1 + 0 = 64.
                        long userAge = (nowDate.Year - birthdayDate.Year - 1) + ((nowDate.Month < birthdayDate.Month) || (nowDate.Month == birthdayDate.Month && nowDate.Day < birthdayDate.Day) ? 0 : 1);

                        // Sex picks the threshold: true compares the age with MajorityAgeMen (65)
                        // and false with MajorityAgeWomen (63). Reaching the threshold sets EDN
                        // true and EDn false, and below it the values are reversed. Continuing the
                        // example, age 64 with Sex true stays under 65, giving EDN false and EDn
                        // true, while with Sex false it meets 63 and the values flip.
                        if ((debtor.Sex && userAge >= MajorityAgeMen) || (!debtor.Sex && userAge >= MajorityAgeWomen))
                        {
                            command.Parameters.Add(AddParameter(command, StringTable.EDN(), DbType.Boolean, true));
                            command.Parameters.Add(AddParameter(command, StringTable.EDn(), DbType.Boolean, false));
                        }
                        else
                        {
                            command.Parameters.Add(AddParameter(command, StringTable.EDN(), DbType.Boolean, false));
                            command.Parameters.Add(AddParameter(command, StringTable.EDn(), DbType.Boolean, true));
                        }
                    }
                    else if (debtor.IsPhysical)
                    {
                        // A physical debtor without a birth date gets the same flags as one under
                        // the threshold: EDN false and EDn true.
                        command.Parameters.Add(AddParameter(command, StringTable.EDN(), DbType.Boolean, false));
                        command.Parameters.Add(AddParameter(command, StringTable.EDn(), DbType.Boolean, true));
                    }

                    command.Parameters.Add(AddParameter(command, StringTable.EEU(), DbType.String, DatabaseHelpers.ToDbValue(debtor.PlaceBirth)));
                    // debtor.Passport must be non-null here, because its fields are read directly.
                    command.Parameters.Add(AddParameter(command, StringTable.EEu(), DbType.String, DatabaseHelpers.ToDbValue(debtor.Passport.Series)));
                    command.Parameters.Add(AddParameter(command, StringTable.EEV(), DbType.String, DatabaseHelpers.ToDbValue(debtor.Passport.Id)));
                    command.Parameters.Add(AddParameter(command, StringTable.EEv(), DbType.String, DatabaseHelpers.ToDbValue(debtor.Passport.Issued)));
                    command.Parameters.Add(AddParameter(command, StringTable.EEW(), DbType.String, DatabaseHelpers.ToDbValue(debtor.Passport.Code)));

                    // An empty passport date is sent as DBNull typed DateTime through one
                    // DatabaseHelpers call, while a filled date is passed as the raw string
                    // through a different DatabaseHelpers call.
                    if (string.IsNullOrEmpty(debtor.Passport.Date))
                    {
                        DatabaseHelpers.AddTypedParameter(command, StringTable.EEw(), DbType.DateTime, DBNull.Value);
                    }
                    else
                    {
                        DatabaseHelpers.AddParameter(command, StringTable.EEw(), debtor.Passport.Date);
                    }

                    // The Deceased value is wrapped in a DebtorPhysicalModel and serialized to
                    // JSON with Json.NET, so this parameter carries the model's serialized text
                    // rather than the bare value.
                    command.Parameters.Add(AddParameter(command, StringTable.LocalText652(), DbType.String, JsonConvert.SerializeObject(new OBVEVO.Domain.Debtor.DebtorPhysicalModel(debtor.Deceased))));

                    // RegionCode is a string, but both region parameters are typed Int32 and
                    // receive the same value. A null or empty code sends DBNull to both.
                    if (!string.IsNullOrEmpty(debtor.Address.RegionCode))
                    {
                        command.Parameters.Add(AddParameter(command, StringTable.cbO(), DbType.Int32, debtor.Address.RegionCode));
                        command.Parameters.Add(AddParameter(command, StringTable.EDo(), DbType.Int32, debtor.Address.RegionCode));
                    }
                    else
                    {
                        command.Parameters.Add(AddParameter(command, StringTable.cbO(), DbType.Int32, DBNull.Value));
                        command.Parameters.Add(AddParameter(command, StringTable.EDo(), DbType.Int32, DBNull.Value));
                    }

                    command.Parameters.Add(AddParameter(command, StringTable.EDR(), DbType.Boolean, debtor.Deregistred));
                    // The separate debtorId argument is what gets bound here; this method never
                    // reads debtor.Id. The same parameter name is used by UpdateRecordOwner for
                    // its ownerId.
                    command.Parameters.Add(AddParameter(command, StringTable.LocalText680(), DbType.Guid, debtorId));

                    // The log entry is written before ExecuteNonQuery, so it appears even when the
                    // update then fails.
                    _log.InfoFormat(StringTable.aIt(), debtor.FullName, debtor.Inn, debtor.Ogrn, debtor.Snils);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при добавление процедуры суда", ex);
            }
        }

        /// <summary>
        /// Сохраняет процедуру суда
        /// </summary>
        /// <param name="transaction">Транзакция</param>
        /// <param name="procedure">Информация о процедуре суда</param>
        internal void SaveProcedure(IDbTransaction transaction, OBVEVO.Domain.Procedures.CourtProcedureInfo procedure)
        {
            // FinishDate, CourtID, JudgeName and NextSessionDate each add one fragment here and
            // one parameter below under the same test, so the two sets of conditions must stay
            // identical. JudgeName and FinishDate are tested for null only, CourtID is compared
            // with Guid.Empty, and NextSessionDate is tested for null or empty.
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            query.Append(StringTable.EEd());
            query.Append(StringTable.EdE());
            query.Append(StringTable.CachedString16382());
            query.Append(StringTable.amh());
            query.Append(StringTable.amI());
            query.Append(StringTable.EEx());
            query.Append(StringTable.aMT());

            if (procedure.FinishDate != null)
            {
                query.Append(StringTable.aMU());
            }

            if (procedure.CourtID != Guid.Empty)
            {
                query.Append(StringTable.aMV());
            }

            query.Append(StringTable.aMv());
            query.Append(StringTable.aMx());
            query.Append(StringTable.aMy());

            if (procedure.JudgeName != null)
            {
                query.Append(StringTable.aMz());
            }

            if (!string.IsNullOrEmpty(procedure.NextSessionDate))
            {
                query.Append(StringTable.ama());
            }

            query.Append(StringTable.amb());
            query.Append(StringTable.amc());
            query.Append(StringTable.amd());
            query.Append(StringTable.ame());
            query.Append(StringTable.amf());
            query.Append(StringTable.amg());
            query.Append(StringTable.EEY());
            query.Append(StringTable.EaF());
            query.Append(StringTable.amN());

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.Transaction = transaction;
                    command.CommandText = query.ToString();

                    command.Parameters.Add(AddParameter(command, StringTable.CachedString746(), DbType.Guid, procedure.ManagerId));
                    command.Parameters.Add(AddParameter(command, StringTable.VX(), DbType.Guid, procedure.ProcedureType));
                    // procedure.Debtor must be set, because its Id is read directly.
                    command.Parameters.Add(AddParameter(command, StringTable.vf(), DbType.Guid, procedure.Debtor.Id));
                    // OrderDate is bound to three parameters (aMt, aMW and amF) and OrderNumber to
                    // two (aMY and aMZ), so those parameters always carry the same values.
                    command.Parameters.Add(AddParameter(command, StringTable.aMt(), procedure.OrderDate));

                    if (procedure.FinishDate != null)
                    {
                        command.Parameters.Add(AddParameter(command, StringTable.aMu(), procedure.FinishDate));
                    }

                    if (procedure.CourtID != Guid.Empty)
                    {
                        command.Parameters.Add(AddParameter(command, StringTable.wK(), DbType.Guid, procedure.CourtID));
                    }

                    command.Parameters.Add(AddParameter(command, StringTable.aMW(), procedure.OrderDate));

                    command.Parameters.Add(AddParameter(command, StringTable.aMY(), DbType.String, procedure.OrderNumber));

                    command.Parameters.Add(AddParameter(command, StringTable.aMZ(), DbType.String, procedure.OrderNumber));

                    if (procedure.JudgeName != null)
                    {
                        command.Parameters.Add(AddParameter(command, StringTable.amA(), DbType.String, procedure.JudgeName));
                    }

                    if (!string.IsNullOrEmpty(procedure.NextSessionDate))
                    {
                        command.Parameters.Add(AddParameter(command, StringTable.amB(), procedure.NextSessionDate));
                    }

                    // Unlike the optional fields above, DateResolution always binds both of its
                    // parameters, with DBNull when it is empty, so its placeholders are in the
                    // statement in every case.
                    if (!string.IsNullOrEmpty(procedure.DateResolution))
                    {
                        command.Parameters.Add(AddParameter(command, StringTable.amC(), procedure.DateResolution));
                        command.Parameters.Add(AddParameter(command, StringTable.amD(), procedure.DateResolution));
                    }
                    else
                    {
                        command.Parameters.Add(AddParameter(command, StringTable.amC(), DBNull.Value));
                        command.Parameters.Add(AddParameter(command, StringTable.amD(), DBNull.Value));
                    }

                    command.Parameters.Add(AddParameter(command, StringTable.amE(), procedure.Cost));

                    command.Parameters.Add(AddParameter(command, StringTable.amF(), procedure.OrderDate));

                    // BeginFoundationType always goes into amG. It also goes into amH only for the
                    // procedure type whose Guid RecordHelper maps from BankruptFarmerpCode; for
                    // every other type amH gets RecordHelper.VoteResult2.Unknown.
                    command.Parameters.Add(AddParameter(command, StringTable.amG(), DbType.Int16, procedure.BeginFoundationType));
                    if (procedure.ProcedureType == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.BankruptFarmerpCode))
                    {
                        command.Parameters.Add(AddParameter(command, StringTable.amH(), DbType.Int16, procedure.BeginFoundationType));
                    }
                    else
                    {
                        command.Parameters.Add(AddParameter(command, StringTable.amH(), DbType.Int16, RecordHelper.VoteResult2.Unknown));
                    }

                    // aib is always bound as false here, whatever state the procedure object
                    // holds.
                    command.Parameters.Add(AddParameter(command, StringTable.aib(), DbType.Boolean, false));

                    // ProjectGroupId goes under the cue name, which InsertProcedureRecord uses for
                    // Stage.
                    command.Parameters.Add(AddParameter(command, StringTable.cue(), DbType.Int32, procedure.ProjectGroupId));

                    // manProcId comes from the procedure object and is bound last. No new Id is
                    // generated here, unlike InsertProcedureRecord.
                    command.Parameters.Add(AddParameter(command, "manProcId", DbType.Guid, procedure.ManProcId));

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при добавление процедуры суда", ex);
            }
        }

        /// <summary>
        /// Сохраняет признаки передачи по типу события
        /// </summary>
        /// <param name="transaction">Транзакция</param>
        /// <param name="eventType">Тип события</param>
        /// <param name="result">Результат процедуры</param>
        internal void SaveStatusFlags(IDbTransaction transaction, byte eventType, ProcedureResult result)
        {
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            query.Append(StringTable.EEd());
            query.Append(StringTable.EEc());
            query.Append(StringTable.CachedString16382());
            query.Append(StringTable.EEy());
            query.Append(StringTable.EEZ());
            query.Append(StringTable.EEz());
            query.Append(StringTable.bdJ());

            // eventType maps to two flags: 1 sets only transferTrust, 2 sets only
            // transferSubordinationAgreement, 3 sets both, and any other value, including 0, sets
            // neither. The raw eventType is also bound, as a byte.
            bool transferTrust = eventType == 1 || eventType == 3;
            bool transferSubordinationAgreement = eventType == 2 || eventType == 3;

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.Transaction = transaction;
                    command.CommandText = query.ToString();

                    command.Parameters.Add(AddParameter(command, StringTable.yW(), DbType.Boolean, transferTrust));
                    command.Parameters.Add(AddParameter(command, StringTable.yw(), DbType.Boolean, transferSubordinationAgreement));
                    command.Parameters.Add(AddParameter(command, StringTable.yX(), DbType.Byte, eventType));
                    // This method binds result.DebtorId, while SaveFoundationFlags binds result.Id
                    // under manProcId.
                    command.Parameters.Add(AddParameter(command, StringTable.CachedString746(), DbType.Guid, result.DebtorId));

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.yx(), ex);
            }
        }

        /// <summary>
        /// Сохраняет признаки передачи и залога по типу события
        /// </summary>
        /// <param name="transaction">Транзакция</param>
        /// <param name="eventType">Тип события</param>
        /// <param name="result">Результат процедуры</param>
        internal void SaveFoundationFlags(IDbTransaction transaction, byte eventType, ProcedureResult result)
        {
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            query.Append(StringTable.EEd());
            query.Append(StringTable.EeA());
            query.Append(StringTable.CachedString16382());
            query.Append(StringTable.Eea());
            query.Append(StringTable.EeB());
            query.Append(StringTable.Eeb());
            query.Append(StringTable.EeC());
            query.Append(StringTable.Eec());
            query.Append(StringTable.amN());

            // Uses the same eventType mapping as SaveStatusFlags. transferTrust feeds four of the
            // five flag parameters and transferSubordinationAgreement feeds one, and eventType
            // itself is not bound. For eventType 2, only the second parameter is true.
            bool transferTrust = eventType == 1 || eventType == 3;
            bool transferSubordinationAgreement = eventType == 2 || eventType == 3;

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.Transaction = transaction;
                    command.CommandText = query.ToString();

                    command.Parameters.Add(AddParameter(command, StringTable.CachedString16344(), DbType.Boolean, transferTrust));
                    command.Parameters.Add(AddParameter(command, StringTable.CachedString16348(), DbType.Boolean, transferSubordinationAgreement));
                    command.Parameters.Add(AddParameter(command, StringTable.CachedString16345(), DbType.Boolean, transferTrust));
                    command.Parameters.Add(AddParameter(command, StringTable.CachedString16347(), DbType.Boolean, transferTrust));
                    command.Parameters.Add(AddParameter(command, StringTable.CachedString16346(), DbType.Boolean, transferTrust));
                    command.Parameters.Add(AddParameter(command, "manProcId", DbType.Guid, result.Id));

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.EeD(), ex);
            }
        }

        /// <summary>
        /// Обновляет владельца записи
        /// </summary>
        /// <param name="transaction">Транзакция</param>
        /// <param name="manProcId">Ид процедуры</param>
        /// <param name="ownerId">Ид владельца</param>
        internal void UpdateRecordOwner(IDbTransaction transaction, Guid manProcId, Guid ownerId)
        {
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            query.Append(StringTable.EEd());
            query.Append(StringTable.EdE());
            query.Append(StringTable.Eed());
            query.Append(StringTable.amN());

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.Transaction = transaction;
                    command.CommandText = query.ToString();

                    // Same statement shape as UpdateLinkedIds, but the transaction is required.
                    // ownerId is bound under LocalText680, the name SaveDebtor uses for debtorId.
                    command.Parameters.Add(AddParameter(command, StringTable.LocalText680(), DbType.Guid, ownerId));
                    command.Parameters.Add(AddParameter(command, "manProcId", DbType.Guid, manProcId));

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка добавления связи менеджера и арбитражного управляющего", ex);
            }
        }

        /// <summary>
        /// Удаляет запись процедуры
        /// </summary>
        /// <param name="transaction">Транзакция</param>
        /// <param name="manProcId">Ид процедуры</param>
        internal void DeleteRecord(IDbTransaction transaction, Guid manProcId)
        {
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            query.Append(StringTable.EeE());
            query.Append(StringTable.CqY());
            query.Append(StringTable.amN());

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.Transaction = transaction;
                    command.CommandText = query.ToString();

                    // The affected-row count from ExecuteNonQuery is discarded, so deleting an id
                    // that no longer exists finishes without error.
                    command.Parameters.Add(AddParameter(command, "manProcId", DbType.Guid, manProcId));

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.Eee(), ex);
            }
        }

        /// <summary>
        /// Удаляет должника
        /// </summary>
        /// <param name="transaction">Транзакция</param>
        /// <param name="debtorId">Ид должника</param>
        internal void DeleteByDebtorId(IDbTransaction transaction, Guid debtorId)
        {
            System.Text.StringBuilder query = new System.Text.StringBuilder();

            query.Append(StringTable.EeE());
            // Deletes from Debtors using the same :id placeholder as GetCourtDebtor. As in
            // DeleteRecord, the affected-row count is ignored.
            query.Append("FROM Debtors ");
            query.Append("WHERE Id = :id");

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.Transaction = transaction;
                    command.CommandText = query.ToString();

                    command.Parameters.Add(AddParameter(command, StringTable.vf(), DbType.Guid, debtorId));

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.EeF(), ex);
            }
        }
    }
}
