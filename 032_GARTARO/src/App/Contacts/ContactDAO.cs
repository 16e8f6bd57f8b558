/*
 * Creates the contact, creditor-registry and claim records built from a manager's data, and reads
 * contacts back by id or INN, all through commands on the inherited connection. Each insert builds
 * a typed dataset row in memory with a new Guid key, sends it through a data adapter inside the
 * caller's transaction, and returns that key. The returned ids chain the calls: InsertContact
 * yields the contact id that InsertCreditorRegistry takes, and its registry id goes into
 * AddClaimRow. AddClaimRow fills a dataset that InsertCreditorClaim then writes. GetFeeDescription
 * supplies commitment text that can be passed to AddClaimRow.
 */
using System;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.Data.CS;
using GARTARO.Data.CS.ProcedureRegister.DAO;

namespace App.Contacts
{
    using OBVEVO.Data;

    /// <summary>
    /// Класс, представляющий доступ к данным по контрагентам и кредиторам
    /// </summary>
    class ContactDao : RegisterDAO
    {
        /// <summary>
        /// Тип контрагентов по умолчанию - кредитор
        /// </summary>
        private readonly Guid DEFAULT_CONTACT_TYPE = new Guid("00000001-0000-0000-0000-000000000000");

        /// <summary>
        /// Инициализирует новый экземпляр класса, представляющего доступ к данным по контрагентам
        /// </summary>
        /// <param name="conn">Подключение к функциональному архиву</param>
        public ContactDao(IDbConnection conn)
            : base(conn)
        {
        }

        /// <summary>
        /// Получает сведения о контрагенте по его идентификатору
        /// </summary>
        /// <param name="contactId">Идентификатор контрагента</param>
        /// <param name="trans">Транзакция</param>
        /// <exception cref="System..Exception">Выбрасывается, если возникла ошибка при получении контрагента по идентификатору</exception>
        public ContactDS GetContactById(Guid contactId, IDbTransaction trans)
        {
            // If no contact has this id, the method returns an empty dataset rather than an error.
            // Any failure while building or running the query is wrapped in a general Exception
            // with the original as its inner exception.
            try
            {
                IDbCommand selCmd = Common.CreateSelectByGuidCommand(_connection, "Contact", "contact_id", contactId);
                using (selCmd)
                {
                    // The command has to join the caller's transaction so that it sees rows that
                    // transaction has inserted; providers such as SqlClient also refuse a command
                    // without it while the connection has an open transaction.
                    selCmd.Transaction = trans;
                    ContactDS ds = new ContactDS();
                    Common.FillDataSet(selCmd, "Contact", ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении контрагента по идентификатору", ex);
            }
        }

        /// <summary>
        /// Получает сведения о контрагенте по его ИНН
        /// </summary>
        /// <param name="innNumber">ИНН контрагента</param>
        /// <param name="trans">Транзакция</param>
        /// <exception cref="System..Exception">Выбрасывается, если возникла ошибка при получении контрагента по ИНН</exception>
        public ContactDS GetContactByInn(String innNumber, IDbTransaction trans)
        {
            StringBuilder sql = new StringBuilder();
            // INN is not treated as unique here: every matching contact is loaded, and when none
            // match, the Contact table is left empty.
            sql.Append("SELECT * FROM Contact ");
            sql.Append("WHERE inn = @inn");

            try
            {
                using (IDbCommand selCmd = _connection.CreateCommand())
                {
                    selCmd.CommandText = sql.ToString();
                    selCmd.Transaction = trans;
                    // The INN goes in as a typed string parameter rather than into the SQL text,
                    // so whatever characters it holds are sent as data.
                    Common.AddTypedParameter(selCmd, "@inn", DbType.String, innNumber);

                    ContactDS ds = new ContactDS();
                    Common.FillDataSet(selCmd, "Contact", ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении контрагента по ИНН", ex);
            }
        }

        /// <summary>
        /// Вставляет сведения о контрагенте
        /// </summary>
        /// <param name="data">Набор данных по управляющему</param>
        /// <param name="trans">Транзакция</param>
        /// <exception cref="System..Exception">Выбрасывается, если возникла ошибка при создании контрагента</exception>
        public Guid InsertContact(ManagerDS.ManagerRow data, IDbTransaction trans)
        {
            // The column list, the parameter list and the parameter bindings below must be kept in
            // the same order and in step; a column added to one needs the other two changed as
            // well.
            StringBuilder sql = new StringBuilder();
            sql.Append("INSERT INTO Contact (");
            sql.Append("contact_id, lastname, middlename, firstname,");
            sql.Append("celphone, inn, phone, type_id,");
            sql.Append("sex, fax, post_index, region1,");
            sql.Append("city, a_address, email, passport_given,");
            sql.Append("passport_number, passport_series");
            sql.Append(") VALUES (");
            sql.Append("@contact_id, @lastname, @middlename, @firstname,");
            sql.Append("@celphone, @inn, @phone, @type_id,");
            sql.Append("@sex, @fax, @post_index, @region1,");
            sql.Append("@city, @a_address, @email, @passport_given,");
            sql.Append("@passport_number, @passport_series");
            sql.Append(")");

            try
            {
                using (IDbCommand insertCommand = _connection.CreateCommand())
                {
                    // The row, including its newly generated contact_id, is built before the
                    // adapter runs, and that client-side id is what the method returns.
                    ContactDS ds = CreateContactDS(data);
                    
                    insertCommand.CommandText = sql.ToString();
                    insertCommand.Transaction = trans;
                    Common.AddParameterWithSize(insertCommand, "@contact_id", DbType.Guid, 0, "contact_id");
                    // The sizes are per-column string lengths, for example 6 for post_index and 20
                    // for inn. Each parameter reads the row column of the same name.
                    Common.AddParameterWithSize(insertCommand, "@lastname", DbType.String, 255, "lastname");
                    Common.AddParameterWithSize(insertCommand, "@middlename", DbType.String, 50, "middlename");
                    Common.AddParameterWithSize(insertCommand, "@firstname", DbType.String, 50, "firstname");
                    Common.AddParameterWithSize(insertCommand, "@celphone", DbType.String, 25, "celphone");
                    Common.AddParameterWithSize(insertCommand, "@inn", DbType.String, 20, "inn");
                    Common.AddParameterWithSize(insertCommand, "@phone", DbType.String, 255, "phone");
                    Common.AddParameterWithSize(insertCommand, "@type_id", DbType.Guid, 0, "type_id");
                    Common.AddParameterWithSize(insertCommand, "@sex", DbType.Boolean, 0, "sex");
                    Common.AddParameterWithSize(insertCommand, "@fax", DbType.String, 25, "fax");
                    Common.AddParameterWithSize(insertCommand, "@post_index", DbType.String, 6, "post_index");
                    Common.AddParameterWithSize(insertCommand, "@region1", DbType.String, 255, "region1");
                    Common.AddParameterWithSize(insertCommand, "@city", DbType.String, 100, "city");
                    Common.AddParameterWithSize(insertCommand, "@a_address", DbType.String, 255, "a_address");
                    Common.AddParameterWithSize(insertCommand, "@email", DbType.String, 255, "email");
                    Common.AddParameterWithSize(insertCommand, "@passport_given", DbType.String, 255, "passport_given");
                    Common.AddParameterWithSize(insertCommand, "@passport_number", DbType.String, 25, "passport_number");
                    Common.AddParameterWithSize(insertCommand, "@passport_series", DbType.String, 25, "passport_series");
                    IDbDataAdapter da = Common.CreateDataAdapter(_connection);
                    da.InsertCommand = insertCommand;
                    // This maps the adapter's default source table name "Table" to the dataset's
                    // Contact table; without it, Update(DataSet) would find no table to insert
                    // from.
                    da.TableMappings.Add("Table", "Contact");
                    da.Update(ds);

                    // Only one row was added, so index 0 is the new contact; its id comes from
                    // CreateContactDS, not from the database.
                    return ds.Contact[0].contact_id;
                }
            }
            catch (Exception ex)
            {
                // Any failure is rethrown as a general Exception wrapping the original. Nothing is
                // rolled back here, so the caller's transaction decides what persists.
                throw new Exception("Произошла ошибка при создании контрагента АУ", ex);
            }
        }

        /// <summary>
        /// Конструирует набор данных для вставляемого контрагента по данным об управляющем
        /// </summary>
        /// <param name="data">Сведения об управляющем</param>
        private ContactDS CreateContactDS(ManagerDS.ManagerRow data)
        {
            ContactDS ctx = new ContactDS();
            ContactDS.ContactRow currentRow = null;
            currentRow = ctx.Contact.NewContactRow();
            // A new Guid is made on every call, so calling InsertContact twice with the same
            // manager row creates two contacts; nothing here looks for an existing contact with
            // the same INN.
            currentRow.contact_id = Guid.NewGuid();
            currentRow.lastname = data.lastname;
            currentRow.middlename = data.middlename;
            currentRow.firstname = data.firstname;
            currentRow.celphone = data.celphone;
            currentRow.inn = data.inn;
            currentRow.phone = data.phone;
            // Every contact made here gets the class's default contact type, whatever the manager
            // row holds.
            currentRow.type_id = DEFAULT_CONTACT_TYPE;
            currentRow.sex = data.sex;
            currentRow.fax = data.fax;
            // The address fields are renamed on the way: a_index becomes post_index, a_region
            // becomes region1 and a_city becomes city, while a_address keeps its name.
            currentRow.post_index = data.a_index;
            currentRow.region1 = data.a_region;
            currentRow.city = data.a_city;
            currentRow.a_address = data.a_address;
            // Typed row getters throw StrongTypingException on a DBNull column, so email starts as
            // an empty string and is copied only when set. The other columns are read directly, so
            // they must be non-null in the manager row.
            currentRow.email = String.Empty;
            if (!data.IsemailNull())
                currentRow.email = data.email;
            currentRow.passport_given = data.passport_given;
            currentRow.passport_number = data.passport_number;
            currentRow.passport_series = data.passport_series;
            // Adding the row puts it in the Added state, the state the adapter's InsertCommand
            // acts on.
            ctx.Contact.AddContactRow(currentRow);
            return ctx;
        }

        /// <summary>
        /// Вставляет сведения о кредиторе
        /// </summary>
        /// <param name="contactId">Идентификатор контрагента</param>
        /// <param name="manProcId">Идентификатор процедуры</param>
        /// <param name="dateIn">Дата включения в реестр</param>
        /// <param name="trans">Транзакция</param>
        /// <exception cref="System..Exception">Выбрасывается, если возникла ошибка при создании кредитора</exception>
        public Guid InsertCreditorRegistry(Guid contactId, Guid manProcId, DateTime dateIn, IDbTransaction trans)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("INSERT INTO CreditorRegistry (");
            sql.Append("registry_id, manproc_id, queue, part,");
            sql.Append("creditor_no, number_line, contact_id, date_in,");
            sql.Append("root_id");
            sql.Append(") VALUES (");
            sql.Append("@registry_id, @manproc_id, @queue, @part,");
            sql.Append("@creditor_no, @number_line, @contact_id, @date_in,");
            sql.Append("@root_id");
            sql.Append(")");

            try
            {
                using (IDbCommand insertCommand = _connection.CreateCommand())
                {
                    insertCommand.CommandText = sql.ToString();
                    insertCommand.Transaction = trans;
                    Common.AddParameterWithSize(insertCommand, "@registry_id", DbType.Guid, 0, "registry_id");
                    Common.AddParameterWithSize(insertCommand, "@manproc_id", DbType.Guid, 0, "manproc_id");
                    Common.AddParameterWithSize(insertCommand, "@queue", DbType.Int16, 0, "queue");
                    Common.AddParameterWithSize(insertCommand, "@part", DbType.Int16, 0, "part");
                    Common.AddParameterWithSize(insertCommand, "@creditor_no", DbType.Int16, 0, "creditor_no");
                    Common.AddParameterWithSize(insertCommand, "@number_line", DbType.Int16, 0, "number_line");
                    Common.AddParameterWithSize(insertCommand, "@contact_id", DbType.Guid, 0, "contact_id");
                    Common.AddParameterWithSize(insertCommand, "@date_in", DbType.DateTime, 0, "date_in");
                    Common.AddParameterWithSize(insertCommand, "@root_id", DbType.Guid, 0, "root_id");

                    IDbDataAdapter da = Common.CreateDataAdapter(_connection);
                    da.InsertCommand = insertCommand;
                    // This uses the same mapping pattern as InsertContact, here pointing the
                    // default source table at CreditorRegistry.
                    da.TableMappings.Add("Table", "CreditorRegistry");

                    // One registry row is created per call, and its in-memory Guid is what the
                    // method returns at the end.
                    CreditorRegistryDS ds = CreateCreditorRegistryDS(contactId, manProcId, dateIn);
                    da.Update(ds);

                    return ds.CreditorRegistry[0].registry_id;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при создании кредитора", ex);
            }
        }

        /// <summary>
        /// Конструирует набор данных по кредиторам для вставляемого контрагента по данным о процедуре
        /// </summary>
        /// <param name="contactId">Идентификатор контрагента</param>
        /// <param name="manProcId">Идентификатор процедуры</param>
        /// <param name="dateIn">Дата включения в реестр</param>
        private CreditorRegistryDS CreateCreditorRegistryDS(Guid contactId, Guid manProcId, DateTime dateIn)
        {
            CreditorRegistryDS ds = new CreditorRegistryDS();
            CreditorRegistryDS.CreditorRegistryRow CrCr = ds.CreditorRegistry.NewCreditorRegistryRow();
            CrCr.registry_id = Guid.NewGuid();
            CrCr.manproc_id = manProcId;
            // queue, part, creditor_no and number_line are fixed, so every registry row created
            // here gets 11, 0, 1 and 1 respectively.
            CrCr.queue = 11;
            CrCr.part = 0;
            CrCr.creditor_no = 1;
            CrCr.number_line = 1;
            CrCr.contact_id = contactId;
            // dateIn is stored as given, time part included.
            CrCr.date_in = dateIn;
            // root_id points to the row's own registry_id, so a newly made entry is its own root.
            CrCr.root_id = CrCr.registry_id;
            ds.CreditorRegistry.AddCreditorRegistryRow(CrCr);
            return ds;
        }

        /// <summary>
        /// Вставляет сведения о текущем требовании к кредитору
        /// </summary>
        /// <param name="cCrDs">Набор данных</param>
        /// <param name="trans">Транзакция</param>
        public void InsertCreditorClaim(CreditorRegistryDS cCrDs, IDbTransaction trans)
        {
            // This method takes a dataset already filled by AddClaimRow instead of building its
            // rows itself.
            StringBuilder sql = new StringBuilder();
            sql.Append("INSERT INTO CreditorClaim (");
            sql.Append("claim_id, registry_id, claim_date, include,");
            sql.Append("claim_sum, number_line, claim_no, commitment,");
            sql.Append("date_in, datetime_added, root_id");
            sql.Append(") VALUES (");
            sql.Append("@claim_id, @registry_id, @claim_date, @include,");
            sql.Append("@claim_sum, @number_line, @claim_no, @commitment,");
            sql.Append("@date_in, @datetime_added, @root_id");
            sql.Append(")");

            try
            {
                using (IDbCommand insertCommand = _connection.CreateCommand())
                {
                    insertCommand.CommandText = sql.ToString();
                    insertCommand.Transaction = trans;
                    Common.AddParameterWithSize(insertCommand, "@claim_id", DbType.Guid, 0, "claim_id");
                    Common.AddParameterWithSize(insertCommand, "@registry_id", DbType.Guid, 0, "registry_id");
                    Common.AddParameterWithSize(insertCommand, "@claim_date", DbType.DateTime, 0, "claim_date");
                    Common.AddParameterWithSize(insertCommand, "@include", DbType.Boolean, 0, "include");
                    // claim_sum is sent as Currency, and number_line and claim_no as Int32,
                    // matching the decimal and int values AddClaimRow assigns.
                    Common.AddParameterWithSize(insertCommand, "@claim_sum", DbType.Currency, 0, "claim_sum");
                    Common.AddParameterWithSize(insertCommand, "@number_line", DbType.Int32, 0, "number_line");
                    Common.AddParameterWithSize(insertCommand, "@claim_no", DbType.Int32, 0, "claim_no");
                    Common.AddParameterWithSize(insertCommand, "@commitment", DbType.String, 0, "commitment");
                    Common.AddParameterWithSize(insertCommand, "@date_in", DbType.DateTime, 0, "date_in");
                    Common.AddParameterWithSize(insertCommand, "@datetime_added", DbType.DateTime, 0, "datetime_added");
                    Common.AddParameterWithSize(insertCommand, "@root_id", DbType.Guid, 0, "root_id");

                    IDbDataAdapter da = Common.CreateDataAdapter(_connection);
                    da.InsertCommand = insertCommand;
                    // Update(DataSet) sends only the table mapped from "Table", so only
                    // CreditorClaim rows in the Added state are written; other tables in the same
                    // dataset, such as CreditorRegistry, are not.
                    da.TableMappings.Add("Table", "CreditorClaim");

                    // After a successful update the adapter accepts the changes by default, so
                    // calling again with the same dataset does not insert those rows a second
                    // time.
                    da.Update(cCrDs);
                }
            }
            catch (Exception ex)
            {
                // Rows inserted before a failing row are not undone here; the caller's transaction
                // has to be rolled back to drop them.
                throw new Exception("Произошла ошибка при добавлении текущего требования", ex);
            }
        }

        /// <summary>
        /// Возвращает наименование обязательства в зависимости от типа процедуры
        /// </summary>
        /// <param name="manProcId">Идентификатор типа процедуры</param>
        public string GetFeeDescription(Guid manProcId)
        {
            // The procedure type id is compared as its ToString() form, which is lowercase, so the
            // case labels are written in lowercase.
            switch (manProcId.ToString())
            {
                // The 00000006 and 00000008 ids give the same text as the default case. 00000009
                // and 0000000a share one text, and any id not listed, 0000000b among them, falls
                // to the default.
                case "00000005-0000-0000-0000-000000000000":
                    return "Вознаграждение временного управляющего";
                case "00000006-0000-0000-0000-000000000000":
                    return "Вознаграждение конкурсного управляющего";
                case "00000007-0000-0000-0000-000000000000":
                    return "Вознаграждение внешнего управляющего";
                case "00000008-0000-0000-0000-000000000000":
                    return "Вознаграждение конкурсного управляющего";
                case "00000009-0000-0000-0000-000000000000":
                    return "Вознаграждение финансового управляющего";
                case "0000000a-0000-0000-0000-000000000000":
                    return "Вознаграждение финансового управляющего";
                default:
                    return "Вознаграждение конкурсного управляющего";
            }
        }

        /// <summary>
        /// Добавляет строку текущего требования в набор данных
        /// </summary>
        /// <param name="CCRds">Набор данных требований</param>
        /// <param name="startDate">Дата начала</param>
        /// <param name="endDate">Дата окончания</param>
        /// <param name="pos">Сумма требования</param>
        /// <param name="registryId">Идентификатор записи реестра</param>
        /// <param name="SrCoNum">Номер требования</param>
        /// <param name="Commitment">Наименование обязательства</param>
        public void AddClaimRow(CreditorRegistryDS CCRds, DateTime startDate, DateTime endDate, decimal pos, Guid registryId, int SrCoNum, String Commitment)
        {
            CreditorRegistryDS.CreditorClaimRow CRcRws = null;
            CRcRws = CCRds.CreditorClaim.NewCreditorClaimRow();
            // Year and month are both compared. A period that starts and ends in the same calendar
            // month is dated at its start: the 10th to the 25th of one month gives the 10th.
            // Otherwise the claim is dated on the last day of the end month: the 20th of one month
            // to the 5th of the next gives the last day of that next month, which DaysInMonth
            // returns as 28 or 29 for February.
            if (startDate.Year == endDate.Year && startDate.Month == endDate.Month)
            {
                CRcRws.claim_date = startDate;
            }
            else
            {
                CRcRws.claim_date = new DateTime(endDate.Year, endDate.Month, System.DateTime.DaysInMonth(endDate.Year, endDate.Month));
            }
            // date_in repeats claim_date, so both follow the rule above.
            CRcRws.date_in = CRcRws.claim_date;
            // This uses local time, not UTC.
            CRcRws.datetime_added = DateTime.Now;
            CRcRws.claim_id = Guid.NewGuid();
            CRcRws.registry_id = registryId;
            CRcRws.include = true;
            // Math.Round with two digits uses banker's rounding by default, so 10.125 becomes
            // 10.12 and 10.135 becomes 10.14.
            CRcRws.claim_sum = Math.Round(pos, 2);
            // The same number fills both number_line and claim_no.
            CRcRws.number_line = SrCoNum;
            CRcRws.claim_no = SrCoNum;
            // Like the registry row, each new claim is its own root.
            CRcRws.root_id = CRcRws.claim_id;
            CRcRws.commitment = Commitment;
            // The row is added in the Added state and stays in memory only, until
            // InsertCreditorClaim sends the dataset.
            CCRds.CreditorClaim.AddCreditorClaimRow(CRcRws);
        }
    }
}
