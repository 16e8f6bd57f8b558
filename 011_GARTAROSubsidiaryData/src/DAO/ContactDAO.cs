/*
 * Reads and writes rows of the Contact table through a caller-supplied IDbConnection, filling and
 * saving ContactDS datasets with data adapters. Each method builds its SQL text in a
 * StringBuilder, creates a fresh command and adapter, maps the adapter's default "Table" result
 * onto the dataset's Contact table, then runs Fill, Update or ExecuteScalar. The two write methods
 * wrap the adapter update in a ReadCommitted transaction and roll it back on failure, while the
 * searches run outside any transaction. Several searches branch on DBCommandsHelper.IsPostgresql
 * to choose between TOP and LIMIT, LIKE and ILIKE, and two string-concatenation syntaxes. Every
 * method except GetContactsCountByInn rethrows failures as ApplicationException with the original
 * as inner exception.
 */
using System;
using System.Data;
using System.Text;
using System.Text.RegularExpressions;
using GARTARO.Subsidiary.Data.Datasets;
using GARTARO.DBHelpers;

namespace GARTARO.Subsidiary.Data.DAO
{
    /// <summary>
    /// Each public method creates and disposes its own command and adapter, so the only state
    /// shared between calls is the connection and the fixed type id below.
    /// </summary>
    internal class ContactDAO
    {
        /// <summary>
        /// Type id treated as the individual-person type: FindPhysicalContactsByName keeps only
        /// rows with this type_id and FindOrganizationByName keeps only rows without it, so the two
        /// name searches never return the same contact.
        /// </summary>
        private readonly Guid physicalPersonId = new Guid("00000001-0000-0000-0000-000000000000");

        /// <summary>
        /// Stores the connection without opening it or checking it for null. The caller owns it and
        /// must open it before AddContact, UpdateContact or GetContactsCountByInn, because
        /// BeginTransaction and ExecuteScalar need an open connection.
        /// </summary>
        public ContactDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Inserts the dataset's Contact rows that are in the Added state, using one parameterised
        /// INSERT that the adapter runs once per row inside a single transaction, so all new rows
        /// are committed or none are. Only InsertCommand is set, so a dataset that also holds
        /// modified or deleted rows makes Update throw, and the whole batch rolls back.
        /// </summary>
        public void AddContact(ContactDS ds)
        {
            StringBuilder sqlCmd = new StringBuilder();

            // The column list and the VALUES list must stay in the same order. Column region1 is
            // fed by the placeholder @region, not @region1.
            sqlCmd.Append("INSERT INTO Contact (contact_id, lastname, firstname,");
            sqlCmd.Append("middlename, inn, post_index, region1, city, a_address,");
            sqlCmd.Append("type_id, passport_series,passport_number, passport_given,");
            sqlCmd.Append("sex, passport_id,ogrn,director,post_index2,region2,city2,a_address2,phone, ");
            sqlCmd.Append("id_region, id_region_postal) ");
            sqlCmd.Append("VALUES (@contact_id, @lastname, @firstname, ");
            sqlCmd.Append("@middlename, @inn, @post_index,@region, @city, ");
            sqlCmd.Append("@a_address, @type_id, @passport_series, @passport_number, ");
            sqlCmd.Append("@passport_given, @sex, @passport_id,@ogrn,@director,@post_index2,@region2,@city2,@a_address2,@phone, ");
            sqlCmd.Append("@id_region, @id_region_postal)");

            // Declared outside the try so the catch block can tell whether a transaction was ever
            // begun.
            IDbTransaction tran = null;

            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlCmd.ToString();

                    // The transaction begins after CreateCommand, so if CreateCommand fails, tran
                    // is still null and the catch block skips Rollback. Attaching it to the
                    // command puts every per-row insert under it.
                    tran = _conn.BeginTransaction(IsolationLevel.ReadCommitted);
                    command.Transaction = tran;

                    // Parameters are declared without values. The last argument names the Contact
                    // column each one reads, so the adapter refills them from every row it
                    // inserts. They follow the placeholder order of the statement, which keeps
                    // them aligned on providers that bind by position.
                    DBCommandsHelper.AddParameterWithoutValue(command, "@contact_id", DbType.Guid, 0, "contact_id");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@lastname", DbType.String, 255, "lastname");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@firstname", DbType.String, 50, "firstname");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@middlename", DbType.String, 50, "middlename");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@inn", DbType.String, 20, "inn");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@post_index", DbType.String, 6, "post_index");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@region", DbType.String, 255, "region1");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@city", DbType.String, 100, "city");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@a_address", DbType.String, 255, "a_address");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@type_id", DbType.Guid, 0, "type_id");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@passport_series", DbType.String, 25, "passport_series");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@passport_number", DbType.String, 25, "passport_number");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@passport_given", DbType.String, 255, "passport_given");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@sex", DbType.Boolean, 0, "sex");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@passport_id", DbType.Guid, 0, "passport_id");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@ogrn", DbType.String, 50, "ogrn");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@director", DbType.String, 255, "director");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@post_index2", DbType.String, 255, "post_index2");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@region2", DbType.String, 255, "region2");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@city2", DbType.String, 255, "city2");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@a_address2", DbType.String, 255, "a_address2");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@phone", DbType.String, 255, "phone");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@id_region", DbType.Int32, 0, "id_region");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@id_region_postal", DbType.Int32, 0, "id_region_postal");

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(_conn);

                    // Without this mapping, Update would look for a DataTable named "Table" in the
                    // dataset and fail. With it, rows are taken from ContactDS's Contact table.
                    adapter.TableMappings.Add("Table", "Contact");
                    adapter.InsertCommand = command;
                    // Unchanged rows are skipped, so passing a freshly filled dataset with no new
                    // rows inserts nothing and commits an empty transaction.
                    adapter.Update(ds);

                    tran.Commit();
                }
            }
            catch (Exception ex)
            {
                // Rolls back only when a transaction was actually started. The original exception
                // becomes the inner exception of the ApplicationException thrown to the caller.
                if (tran != null)
                    tran.Rollback();

                throw new ApplicationException("Произошла ошибка при добавлении контрагента", ex);
            }
        }

        /// <summary>
        /// Writes Contact rows back through one UPDATE keyed on contact_id, all inside one
        /// ReadCommitted transaction. The same UPDATE command is also assigned as InsertCommand, so
        /// rows in the Added state are sent through this UPDATE rather than an INSERT. No
        /// DeleteCommand is set, so a deleted row makes Update throw and the whole batch rolls
        /// back.
        /// </summary>
        public void UpdateContact(ContactDS ds)
        {
            StringBuilder sqlCmd = new StringBuilder();

            // Every column except contact_id is overwritten from the row, so a field holding
            // DBNull in the row is written as NULL in the table.
            sqlCmd.Append("UPDATE Contact SET lastname = @lastname, ");
            sqlCmd.Append("firstname = @firstname,");
            sqlCmd.Append("middlename = @middlename,");
            sqlCmd.Append("inn = @inn,");
            sqlCmd.Append("post_index = @post_index,");
            sqlCmd.Append("region1 = @region,");
            sqlCmd.Append("city = @city,");
            sqlCmd.Append("a_address = @a_address,");
            sqlCmd.Append("type_id = @type_id,");
            sqlCmd.Append("passport_series = @passport_series,");
            sqlCmd.Append("passport_number = @passport_number,");
            sqlCmd.Append("passport_given = @passport_given,");
            sqlCmd.Append("sex = @sex,");
            sqlCmd.Append("passport_id = @passport_id, ");
            sqlCmd.Append("ogrn = @ogrn, ");
            sqlCmd.Append("director = @director, ");
            sqlCmd.Append("post_index2 = @post_index2, ");
            sqlCmd.Append("region2 = @region2, ");
            sqlCmd.Append("city2 = @city2, ");
            sqlCmd.Append("a_address2 = @a_address2, ");
            sqlCmd.Append("phone = @phone, ");
            sqlCmd.Append("id_region = @id_region, ");
            sqlCmd.Append("id_region_postal = @id_region_postal ");
            sqlCmd.Append("WHERE contact_id = @contact_id");

            IDbTransaction tran = null;

            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlCmd.ToString();

                    // Declared in placeholder order, with @contact_id last to match its place in
                    // the WHERE clause. Reordering them would misbind on providers that bind by
                    // position.
                    DBCommandsHelper.AddParameterWithoutValue(command, "@lastname", DbType.String, 255, "lastname");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@firstname", DbType.String, 50, "firstname");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@middlename", DbType.String, 50, "middlename");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@inn", DbType.String, 20, "inn");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@post_index", DbType.String, 6, "post_index");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@region", DbType.String, 255, "region1");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@city", DbType.String, 100, "city");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@a_address", DbType.String, 255, "a_address");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@type_id", DbType.Guid, 0, "type_id");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@passport_series", DbType.String, 25, "passport_series");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@passport_number", DbType.String, 25, "passport_number");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@passport_given", DbType.String, 255, "passport_given");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@sex", DbType.Boolean, 0, "sex");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@passport_id", DbType.Guid, 0, "passport_id");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@ogrn", DbType.String, 50, "ogrn");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@director", DbType.String, 255, "director");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@post_index2", DbType.String, 255, "post_index2");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@region2", DbType.String, 255, "region2");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@city2", DbType.String, 255, "city2");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@a_address2", DbType.String, 255, "a_address2");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@phone", DbType.String, 255, "phone");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@id_region", DbType.Int32, 0, "id_region");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@id_region_postal", DbType.Int32, 0, "id_region_postal");
                    DBCommandsHelper.AddParameterWithoutValue(command, "@contact_id", DbType.Guid, 0, "contact_id");

                    // Unlike AddContact, the transaction starts after the parameters are declared.
                    // Either order works, because it only has to be attached before Update
                    // executes the command.
                    tran = _conn.BeginTransaction(IsolationLevel.ReadCommitted);
                    command.Transaction = tran;

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(_conn);

                    adapter.TableMappings.Add("Table", "Contact");
                    adapter.UpdateCommand = command;
                    adapter.InsertCommand = command;
                    adapter.Update(ds);

                    tran.Commit();
                }
            }
            catch (Exception ex)
            {
                if (tran != null)
                    tran.Rollback();

                throw new ApplicationException("Произошла ошибка при обновлении контрагента", ex);
            }
        }

        /// <summary>
        /// Returns contacts of the given type whose INN contains the argument as a substring. A
        /// count above zero caps the number of rows, and zero or less returns all of them. A null
        /// or empty INN returns an empty ContactDS without touching the database.
        /// </summary>
        public ContactDS FindContactsByInnAndType(string inn, Guid typeId, int count = 0)
        {
            if (String.IsNullOrEmpty(inn))
                return new ContactDS();

            StringBuilder sqlCmd = new StringBuilder();

            // The row cap goes in front as TOP n on non-PostgreSQL connections and at the end as
            // LIMIT n on PostgreSQL. For example, count 10 gives "SELECT TOP 10 contact_id, …" or
            // "… ORDER BY lastname, firstname, middlename LIMIT 10".
            if (count > 0 && !DBCommandsHelper.IsPostgresql(_conn))
                sqlCmd.AppendFormat("SELECT TOP {0} contact_id, lastname, firstname, ", count);
            else
                sqlCmd.Append("SELECT contact_id, lastname, firstname, ");

            sqlCmd.Append("middlename, inn, ");
            sqlCmd.Append("post_index, region1, city, ");
            sqlCmd.Append("a_address, type_id, ");
            sqlCmd.Append("passport_series, passport_number, ");
            sqlCmd.Append("passport_given, ogrn, ");
            sqlCmd.Append("director, post_index2, ");
            sqlCmd.Append("region2, city2, a_address2, ");
            sqlCmd.Append("phone, id_region, id_region_postal ");
            sqlCmd.Append("FROM Contact ");
            // The type filter is an exact match and the INN filter a pattern match. Ordering by
            // the three name parts happens before any cap, so TOP or LIMIT keep the alphabetically
            // first rows.
            sqlCmd.Append("WHERE type_id = @type_id AND inn LIKE @inn ");
            sqlCmd.Append("ORDER BY lastname, firstname, middlename ");

            if (count > 0 && DBCommandsHelper.IsPostgresql(_conn))
                sqlCmd.AppendFormat("LIMIT {0}", count);

            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlCmd.ToString();

                    DBCommandsHelper.AddParameterWithValue(command, "@type_id", DbType.Guid, typeId);
                    // The INN is wrapped in percent signs for a contains match. For example,
                    // "7701" becomes "%7701%" and matches any INN holding those four digits in a
                    // row.
                    DBCommandsHelper.AddParameterWithValue(command, "@inn", DbType.String, String.Format("%{0}%", inn));

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(_conn);

                    adapter.TableMappings.Add("Table", "Contact");

                    ContactDS ds = new ContactDS();

                    adapter.SelectCommand = command;
                    // Fill adds one row per match to the Contact table of the new dataset, which
                    // is returned even when nothing matched.
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении контрагентов по ИНН", ex);
            }
        }

        /// <summary>
        /// Searches individuals only, matching the text against the full name built from the last,
        /// first and middle names joined by single spaces, so a query can span name parts. For
        /// example, "B C" matches lastname "A", firstname "B", middlename "C" through fio "A B C".
        /// On PostgreSQL, ILIKE makes the match case-insensitive. The result carries country and
        /// country2 but not ogrn, director or phone.
        /// </summary>
        public ContactDS FindPhysicalContactsByName(string physicalName, int count = 0)
        {
            if (String.IsNullOrEmpty(physicalName))
                return new ContactDS();

            // Trim(' ') strips only space characters at the ends, not tabs or line breaks.
            physicalName = physicalName.Trim(' ');
            // This turns LIKE wildcards into bracketed literals, so "50%" becomes "50[%]". Each
            // special character is bracketed once, so no added bracket is escaped again.
            physicalName = Regex.Replace(physicalName, @"[\[\]%_]", "[$0]");

            StringBuilder sqlCmd = new StringBuilder();

            // Same TOP/LIMIT split as in FindContactsByInnAndType. The cap sits on the outer
            // query, so it counts rows after the name filter.
            if (count > 0 && !DBCommandsHelper.IsPostgresql(_conn))
                sqlCmd.AppendFormat("SELECT TOP {0} sub.* ", count);
            else
                sqlCmd.Append("SELECT sub.* ");

            // PostgreSQL's || yields NULL if any operand is NULL, so COALESCE turns missing name
            // parts into empty strings. For example, no middle name gives "A B " and still matches
            // "%A B%". The other branch joins with & and a double-quoted space.
            if (DBCommandsHelper.IsPostgresql(_conn))
                sqlCmd.Append("FROM (SELECT COALESCE(lastname, '') || ' ' || COALESCE(firstname, '') || ' ' || COALESCE(middlename, '') as fio, ");
            else
                sqlCmd.Append("FROM (SELECT lastname & \" \" & firstname & \" \" & middlename as fio, ");

            sqlCmd.Append("contact_id, inn, lastname, firstname, middlename, ");
            sqlCmd.Append("post_index, region1, city, ");
            sqlCmd.Append("a_address, type_id, ");
            sqlCmd.Append("passport_series, passport_number, ");
            sqlCmd.Append("region2, post_index2, city2, a_address2, ");
            // The inner query already restricts rows to the individual type, so the outer WHERE
            // filters only on fio. sub.* returns fio as an extra column alongside the contact
            // columns.
            sqlCmd.Append("passport_given, id_region, id_region_postal, country, country2 FROM Contact WHERE type_id = @type_id) sub ");

            if (DBCommandsHelper.IsPostgresql(_conn))
                sqlCmd.Append("WHERE sub.fio ILIKE @fio ");
            else
                sqlCmd.Append("WHERE sub.fio LIKE @fio ");

            sqlCmd.Append("ORDER BY sub.lastname, sub.firstname, sub.middlename ");

            if (count > 0 && DBCommandsHelper.IsPostgresql(_conn))
                sqlCmd.AppendFormat("LIMIT {0}", count);

            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    // Added in the order the placeholders occur in the text: @type_id in the inner
                    // query before @fio in the outer one.
                    DBCommandsHelper.AddParameterWithValue(command, "@type_id", DbType.Guid, physicalPersonId);
                    // For example, the input "  ab_c " becomes "ab[_]c" after trimming and
                    // escaping, then "%ab[_]c%".
                    DBCommandsHelper.AddParameterWithValue(command, "@fio", DbType.String, String.Format("%{0}%", physicalName));

                    command.CommandText = sqlCmd.ToString();

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(_conn);

                    adapter.TableMappings.Add("Table", "Contact");

                    ContactDS ds = new ContactDS();

                    adapter.SelectCommand = command;
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении контрагентов по ФИО", ex);
            }
        }

        /// <summary>
        /// Finds contacts whose type_id differs from the individual type and whose lastname or
        /// shortname contains the text, ordered by lastname, with the same optional row cap as the
        /// other searches. Unlike the individual search, the input isn't trimmed, so surrounding
        /// spaces become part of the pattern.
        /// </summary>
        public ContactDS FindOrganizationByName(string name, int count = 0)
        {
            if (String.IsNullOrEmpty(name))
                return new ContactDS();

            // Bracket-escapes LIKE special characters just as FindPhysicalContactsByName does, but
            // without trimming first.
            name = Regex.Replace(name, @"[\[\]%_]", "[$0]");

            StringBuilder sqlCmd = new StringBuilder();

            if (count > 0 && !DBCommandsHelper.IsPostgresql(_conn))
                sqlCmd.AppendFormat("SELECT TOP {0} ", count);
            else
                sqlCmd.Append("SELECT ");

            sqlCmd.Append("contact_id, inn, lastname, ");
            sqlCmd.Append("post_index, region1, city, ");
            sqlCmd.Append("a_address, type_id, ");
            sqlCmd.Append("passport_series, passport_number, ");
            sqlCmd.Append("post_index2, region2, city2, a_address2, ");
            sqlCmd.Append("phone, director, id_region, id_region_postal, country, country2 ");
            sqlCmd.Append("FROM Contact ");

            // One @lastname parameter is used for both lastname and shortname. The select list
            // leaves out firstname, middlename, passport_given, ogrn and shortname itself.
            if (DBCommandsHelper.IsPostgresql(_conn))
                sqlCmd.Append("WHERE (lastname ILIKE @lastname OR shortname ILIKE @lastname) AND type_id <> @type_id ");
            else
                sqlCmd.Append("WHERE (lastname LIKE @lastname OR shortname LIKE @lastname) AND type_id <> @type_id ");

            sqlCmd.Append("ORDER BY lastname ");

            if (count > 0 && DBCommandsHelper.IsPostgresql(_conn))
                sqlCmd.AppendFormat("LIMIT {0}", count);

            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlCmd.ToString();

                    DBCommandsHelper.AddParameterWithValue(command, "@lastname", DbType.String, String.Format("%{0}%", name));
                    // type_id <> @type_id excludes individuals. Rows whose type_id is NULL are
                    // excluded too, because a comparison with NULL is never true.
                    DBCommandsHelper.AddParameterWithValue(command, "@type_id", DbType.Guid, physicalPersonId);

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(_conn);
                    adapter.TableMappings.Add("Table", "Contact");

                    ContactDS ds = new ContactDS();

                    adapter.SelectCommand = command;
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при поиске организации по имени", ex);
            }
        }

        /// <summary>
        /// Loads the contact with the given id into a new dataset. If no row has that id, the
        /// dataset simply gets no rows and no exception is thrown. Unlike the searches, it has no
        /// row cap and no empty-input shortcut.
        /// </summary>
        public ContactDS GetByContactId(Guid contactId)
        {
            StringBuilder sqlCmd = new StringBuilder();

            sqlCmd.Append("SELECT contact_id, lastname, firstname, ");
            sqlCmd.Append("middlename, inn, ");
            sqlCmd.Append("post_index, region1, city, ");
            sqlCmd.Append("a_address, type_id, ");
            sqlCmd.Append("passport_series, passport_number, ");
            sqlCmd.Append("passport_given, ogrn, ");
            sqlCmd.Append("director, post_index2, ");
            sqlCmd.Append("region2, city2, a_address2, ");
            sqlCmd.Append("phone, id_region, id_region_postal, country, country2 ");
            sqlCmd.Append("FROM Contact ");
            sqlCmd.Append("WHERE contact_id = @contact_id");

            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlCmd.ToString();

                    DBCommandsHelper.AddParameterWithValue(command, "@contact_id", DbType.Guid, contactId);

                    ContactDS ds = new ContactDS();

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(_conn);

                    adapter.SelectCommand = command;
                    // Here the mapping is added after SelectCommand. The order is irrelevant,
                    // since both only need to be set before Fill.
                    adapter.TableMappings.Add("Table", "Contact");
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении контрагента по его идентификатору", ex);
            }
        }

        /// <summary>
        /// Counts contacts whose INN equals the argument exactly, with no wildcards. This is the
        /// one method without a try/catch, so provider exceptions reach the caller unwrapped. It
        /// calls ExecuteScalar directly, which needs the connection to be open already.
        /// </summary>
        public int GetContactsCountByInn(string inn)
        {
            string sqlCmd = "SELECT COUNT(*) FROM Contact WHERE inn = @inn";

            using (IDbCommand command = _conn.CreateCommand())
            {
                command.CommandText = sqlCmd;

                DBCommandsHelper.AddParameterWithValue(command, "@inn", DbType.String, inn);

                object result = command.ExecuteScalar();

                // COUNT(*) comes back as Int32 or Int64 depending on the provider (PostgreSQL
                // returns bigint), and Convert.ToInt32 accepts either. A result that IsDbNull
                // reports as null gives 0.
                if (!DBCommandsHelper.IsDbNull(result))
                    return Convert.ToInt32(result);

                return 0;
            }
        }

        /// <summary>
        /// Exact-match counterpart of FindContactsByInnAndType: any type, no row cap, no ordering
        /// and no empty-input shortcut. It returns the same select list as GetByContactId,
        /// including country and country2.
        /// </summary>
        public ContactDS GetContactsByInn(string inn)
        {
            StringBuilder sqlCmd = new StringBuilder();

            sqlCmd.Append("SELECT contact_id, lastname, firstname, ");
            sqlCmd.Append("middlename, inn, ");
            sqlCmd.Append("post_index, region1, city, ");
            sqlCmd.Append("a_address, type_id, ");
            sqlCmd.Append("passport_series, passport_number, ");
            sqlCmd.Append("passport_given, ogrn, ");
            sqlCmd.Append("director, post_index2, ");
            sqlCmd.Append("region2, city2, a_address2, ");
            sqlCmd.Append("phone, id_region, id_region_postal, country, country2 ");
            sqlCmd.Append("FROM Contact ");
            sqlCmd.Append("WHERE inn = @inn");

            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlCmd.ToString();

                    DBCommandsHelper.AddParameterWithValue(command, "@inn", DbType.String, inn);

                    ContactDS ds = new ContactDS();

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(_conn);

                    adapter.TableMappings.Add("Table", "Contact");
                    adapter.SelectCommand = command;
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении контрагентов по ИНН", ex);
            }
        }

        /// <summary>
        /// Returns every contact whose ogrn equals the argument exactly, with the same columns as
        /// GetByContactId and GetContactsByInn. No ordering or row cap applies.
        /// </summary>
        public ContactDS GetContactsByOgrn(string ogrn)
        {
            StringBuilder sqlCmd = new StringBuilder();

            sqlCmd.Append("SELECT contact_id, lastname, firstname, ");
            sqlCmd.Append("middlename, inn, ");
            sqlCmd.Append("post_index, region1, city, ");
            sqlCmd.Append("a_address, type_id, ");
            sqlCmd.Append("passport_series, passport_number, ");
            sqlCmd.Append("passport_given, ogrn, ");
            sqlCmd.Append("director, post_index2, ");
            sqlCmd.Append("region2, city2, a_address2, ");
            sqlCmd.Append("phone, id_region, id_region_postal, country, country2 ");
            sqlCmd.Append("FROM Contact ");
            sqlCmd.Append("WHERE ogrn = @ogrn");

            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlCmd.ToString();

                    DBCommandsHelper.AddParameterWithValue(command, "@ogrn", DbType.String, ogrn);

                    ContactDS ds = new ContactDS();

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(_conn);

                    adapter.TableMappings.Add("Table", "Contact");
                    adapter.SelectCommand = command;
                    adapter.Fill(ds);

                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении контрагентов по ОГРН", ex);
            }
        }

        #region Переменные-члены класса

        /// <summary>
        /// Connection shared by all methods. It is set once in the constructor and never
        /// reassigned, opened or closed in this class.
        /// </summary>
        private IDbConnection _conn;

        #endregion
    }
}
