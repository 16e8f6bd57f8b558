/*
 * Reads and writes rows of the ControlPerson table for a procedure identified by manproc_id, and
 * most reads join each row to its Contact row. Query text is built in a StringBuilder, typed
 * parameters are added through DBCommandsHelper, and the command runs either directly or through
 * an adapter that fills a ControlPersonDS whose result table is mapped to ControlPerson. Insert
 * and update push a whole dataset through the adapter inside their own ReadCommitted transaction.
 * The copy methods instead run under a transaction the caller supplies and never commit or roll it
 * back. All methods use the connection given to the constructor, and the public ones wrap failures
 * in an ApplicationException that keeps the original exception as InnerException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Text;
using GARTARO.DBHelpers;
using GARTARO.DBHelpers.Controllers;
using GARTARO.Subsidiary.Data.Datasets;

namespace GARTARO.Subsidiary.Data.DAO
{
    /// <summary>
    /// Объект доступа к БД, реализующий методы, 
    /// связанные с контролирующими лицами
    /// </summary>
    internal class ControlPersonDAO
    {
        /// <summary>
        /// Подключение к БД
        /// </summary>
        internal IDbConnection Connection { get; private set; }
        
        #region Конструкторы
        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="conn">Подключение к БД</param>
        public ControlPersonDAO(IDbConnection conn)
        {
            // The connection is stored as given and is never opened, closed or disposed in this
            // class, so the caller owns its lifetime. GetControlPersonsCount calls ExecuteReader
            // directly, and the insert and update methods call BeginTransaction, so both need the
            // connection already open.
            Connection = conn;
        }
        #endregion
        #region GetControlPersonsCount
        /// <summary>
        /// Counts the procedure's ControlPerson rows in the database instead of loading them, and
        /// returns 0 for a procedure that has none.
        /// </summary>
        public int GetControlPersonsCount(Guid manprocId)
        {
            StringBuilder sbCommandText = new StringBuilder();
            if (DBCommandsHelper.IsPostgresql(Connection))
            {
                // PostgreSQL returns COUNT(*) as bigint, so it is cast to int here to let GetInt32
                // read it below; the other branch leaves the result type to the server.
                sbCommandText.Append("SELECT COUNT(*)::int FROM ControlPerson ");
            }
            else
            {
                sbCommandText.Append("SELECT COUNT(*) FROM ControlPerson ");
            }
            // Both SELECT branches end with a trailing space, so the WHERE clause can be appended
            // directly after them.
            sbCommandText.Append("WHERE manproc_id = @manproc_id");
            // Declared outside the try so that the catch block can still reach the reader if a
            // later step fails.
            IDataReader dr = null;
            try
            {
                using (IDbCommand cmdSelect = Connection.CreateCommand())
                {
                    cmdSelect.CommandText = sbCommandText.ToString();
                    // The procedure id travels as a typed Guid parameter rather than being spliced
                    // into the SQL text.
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@manproc_id",
                        DbType.Guid, manprocId);
                    // The using statement assigns dr, so the reader is disposed both on return and
                    // when an exception leaves the block.
                    using (dr = cmdSelect.ExecuteReader())
                    {
                        int result = 0;
                        // COUNT yields a single row. If no row comes back or its value is NULL,
                        // result keeps its initial 0. Example: three matching rows read as 3.
                        if (dr.Read() && !DBCommandsHelper.IsDbNull(dr.GetValue(0))) result = dr.GetInt32(0);
                        return result;
                    }
                }
            }
            catch (Exception ex)
            {
                // If the failure came after the reader opened, it is closed here. If ExecuteReader
                // itself threw, dr is still null and this step is skipped.
                if (dr != null && !dr.IsClosed) dr.Close();
                throw new ApplicationException(
                    "Произошла ошибка при получении количества контролирующих лиц должника", ex);
            }
        }
        #endregion
        #region GetAllControlPersonsShort/GetAllNamesByManprocId
        /// <summary>
        /// Получить всех ОПОРВ и КЛСД по идентификатору процедуры
        /// </summary>
        /// <param name="manprocId">Идентификатор процедуры</param>
        /// <returns>Набор записей</returns>
        public ControlPersonDS GetAllControlPersonsShort(Guid manprocId)
        {
            // Selects only identifying columns (the name parts, the control type and period, the
            // contact type, INN and OGRN) instead of the full list built by
            // FillSelectControlPersonCommand. The INNER JOIN drops any ControlPerson row whose
            // contact_id has no matching Contact row.
            StringBuilder sbCommandText = new StringBuilder();
            sbCommandText.Append("SELECT CP.control_person_id, C.contact_id, C.lastname, C.firstname, ");
            sbCommandText.Append("C.middlename, CP.control_type, CP.start_control_date, ");
            sbCommandText.Append("CP.finish_control_date, C.type_id, C.inn, C.ogrn ");
            sbCommandText.Append("FROM ControlPerson CP ");
            sbCommandText.Append("INNER JOIN Contact C ON C.contact_id = CP.contact_id ");
            sbCommandText.Append("WHERE CP.manproc_id = @manproc_id");
            try
            {
                using (IDbCommand cmdSelect = Connection.CreateCommand())
                {
                    cmdSelect.CommandText = sbCommandText.ToString();
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@manproc_id",
                        DbType.Guid, manprocId);
                    ControlPersonDS ds = new ControlPersonDS();
                    var adapter = DBCommandsHelper.GetAdapter(Connection);
                    // The adapter names its first result set Table. Mapping that name to
                    // ControlPerson makes Fill put the rows into the dataset's ControlPerson table
                    // instead of adding a new table called Table.
                    adapter.TableMappings.Add("Table", "ControlPerson");
                    adapter.SelectCommand = cmdSelect;
                    // When nothing matches, Fill leaves the ControlPerson table empty and the
                    // method still returns a dataset, not null.
                    adapter.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении КДЛ", ex);
            }
        }
        /// <summary>
        /// Получить все наименования ОПОРВ и КЛСД по идентификатору процедуры
        /// </summary>
        /// <param name="manprocId">Идентификатор процедуры</param>
        /// <returns>Набор записей</returns>
        public ControlPersonDS GetAllNamesByManprocId(Guid manprocId)
        {
            // Narrower than GetAllControlPersonsShort: only the two ids, the three name parts and
            // type_id are read. Dates, control type, INN and OGRN stay unset in the filled rows.
            StringBuilder sbCommandText = new StringBuilder();
            sbCommandText.Append("SELECT CP.control_person_id, C.contact_id, C.lastname, C.firstname, C.middlename, C.type_id ");
            sbCommandText.Append("FROM ControlPerson CP ");
            sbCommandText.Append("INNER JOIN Contact C ON C.contact_id = CP.contact_id ");
            sbCommandText.Append("WHERE CP.manproc_id = @manproc_id");
            try
            {
                using (IDbCommand cmdSelect = Connection.CreateCommand())
                {
                    cmdSelect.CommandText = sbCommandText.ToString();
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@manproc_id",
                        DbType.Guid, manprocId);
                    ControlPersonDS ds = new ControlPersonDS();
                    var adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Add("Table", "ControlPerson");
                    adapter.SelectCommand = cmdSelect;
                    adapter.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении наименований КДЛ", ex);
            }
        }
        #endregion
        #region GetAllControlPersons
        /// <summary>
        /// Получить всех ОПОРВ и КЛСД по идентификатору процедуры
        /// </summary>
        /// <param name="manprocId">Идентификатор процедуры</param>
        /// <returns>Набор данных</returns>
        public ControlPersonDS GetAllControlPersons(Guid manprocId)
        {
            // Uses the full column list that it shares with the single-record lookups, so these
            // rows also carry address, passport, items_data and changelog data.
            StringBuilder sbSelect = new StringBuilder();
            // FillSelectControlPersonCommand appends the SELECT, FROM and JOIN part with no WHERE,
            // and each caller then appends its own filter.
            FillSelectControlPersonCommand(sbSelect);
            sbSelect.Append("WHERE CP.manproc_id = @manproc_id");
            try
            {
                using (IDbCommand cmdSelect = Connection.CreateCommand())
                {
                    cmdSelect.CommandText = sbSelect.ToString();
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@manproc_id",
                        DbType.Guid, manprocId);
                    ControlPersonDS ds = new ControlPersonDS();
                    var adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Add("Table", "ControlPerson");
                    adapter.SelectCommand = cmdSelect;
                    adapter.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении всех КДЛ по процедуре", ex);
            }
        }
        #endregion

        #region GetControlPerson
        /// <summary>
        /// Получить ОПОРВ или КЛСД
        /// </summary>
        /// <param name="controlPersonId">Идентификатор контролируещего лица</param>
        /// <returns>Набор данных</returns>
        public ControlPersonDS GetControlPersonById(int controlPersonId)
        {
            // Filters on control_person_id alone, without manproc_id, so the row is found
            // whichever procedure it belongs to. An unknown id yields an empty ControlPerson
            // table.
            StringBuilder sbSelect = new StringBuilder();
            FillSelectControlPersonCommand(sbSelect);
            sbSelect.Append("WHERE CP.control_person_id = @control_person_id");
            try
            {
                using (IDbCommand cmdSelect = Connection.CreateCommand())
                {
                    cmdSelect.CommandText = sbSelect.ToString();
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@control_person_id",
                        DbType.Int32, controlPersonId);
                    ControlPersonDS ds = new ControlPersonDS();
                    var adapter = DBCommandsHelper.GetAdapter(Connection);
                    // Clearing first means a Table mapping already present on the adapter cannot
                    // clash with the one added next. The listing methods above add their mapping
                    // without clearing.
                    adapter.TableMappings.Clear();
                    adapter.TableMappings.Add("Table", "ControlPerson");
                    adapter.SelectCommand = cmdSelect;
                    adapter.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении КДЛ", ex);
            }
        }

        /// <summary>
        /// Получить КДЛ по идентификатору контрагента
        /// </summary>
        /// <param name="contactId">Идентификатор контрагента</param>
        /// <param name="manprocId">Идентификатор процедуры</param>
        /// <returns>Набор данных</returns>
        public ControlPersonDS GetControlPersonByContactId(Guid contactId, Guid manprocId)
        {
            StringBuilder sbSelect = new StringBuilder();
            FillSelectControlPersonCommand(sbSelect);
            // Both conditions must hold, so the same contact acting as a control person in a
            // different procedure is not returned. contact_id is qualified with C because both
            // joined tables have that column.
            sbSelect.Append("WHERE C.contact_id = @contact_id AND CP.manproc_id = @manproc_id");
            
            try
            {
                using (IDbCommand cmdSelect = Connection.CreateCommand())
                {
                    cmdSelect.CommandText = sbSelect.ToString();
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@contact_id", DbType.Guid, contactId);
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@manproc_id", DbType.Guid, manprocId);
                    ControlPersonDS ds = new ControlPersonDS();
                    var adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Clear();
                    adapter.TableMappings.Add("Table", "ControlPerson");
                    adapter.SelectCommand = cmdSelect;
                    adapter.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении КДЛ по идентификатору контрагента", ex);
            }
        }

        /// <summary>
        /// Получить КДЛ по ИНН контрагента
        /// </summary>
        /// <param name="inn">ИНН контрагента</param>
        /// <param name="manprocId">Идентификатор процедуры</param>
        /// <returns>Набор данных</returns>
        public ControlPersonDS GetControlPersonByInn(string inn, Guid manprocId)
        {
            StringBuilder sbSelect = new StringBuilder();
            FillSelectControlPersonCommand(sbSelect);
            // Compares the INN text exactly as passed, with no trimming or normalising here, and
            // only within the given procedure.
            sbSelect.Append("WHERE C.inn = @inn AND CP.manproc_id = @manproc_id");
            try
            {
                using (IDbCommand cmdSelect = Connection.CreateCommand())
                {
                    cmdSelect.CommandText = sbSelect.ToString();
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@inn", DbType.String, inn);
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@manproc_id", DbType.Guid, manprocId);
                    ControlPersonDS ds = new ControlPersonDS();
                    var adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Clear();
                    adapter.TableMappings.Add("Table", "ControlPerson");
                    adapter.SelectCommand = cmdSelect;
                    adapter.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении КДЛ по ИНН контрагента", ex);
            }
        }


        /// <summary>
        /// Получить КДЛ по ОГРН контрагента
        /// </summary>
        /// <param name="ogrn">ОГРН контрагента</param>
        /// <param name="manprocId">Идентификатор процедуры</param>
        /// <returns>Набор данных</returns>
        public ControlPersonDS GetControlPersonByOgrn(string ogrn, Guid manprocId)
        {
            StringBuilder sbSelect = new StringBuilder();
            FillSelectControlPersonCommand(sbSelect);
            // Same pattern as GetControlPersonByInn but keyed on C.ogrn. Several rows come back if
            // more than one contact in the procedure shares the value.
            sbSelect.Append("WHERE C.ogrn = @ogrn AND CP.manproc_id = @manproc_id");
            try
            {
                using (IDbCommand cmdSelect = Connection.CreateCommand())
                {
                    cmdSelect.CommandText = sbSelect.ToString();
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@ogrn", DbType.String, ogrn);
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@manproc_id", DbType.Guid, manprocId);
                    ControlPersonDS ds = new ControlPersonDS();
                    var adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Clear();
                    adapter.TableMappings.Add("Table", "ControlPerson");
                    adapter.SelectCommand = cmdSelect;
                    adapter.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении КДЛ по ОГРН контрагента", ex);
            }
        }

        /// <summary>
        /// Формирование текста запроса выборки ОПОРВ и КЛСД
        /// </summary>
        /// <param name="cmdText">Строковый объект для вставки текста запроса</param>
        private void FillSelectControlPersonCommand(StringBuilder cmdText)
        {
            // The columns are listed by name. snils, birthday, the control type and dates,
            // items_data, control_types_changelog and loaded_info_source come from ControlPerson,
            // and the rest come from Contact. A dataset column left out of this list stays unset
            // after Fill. The text ends after the join with a trailing space, so callers append a
            // WHERE clause straight after it.
            cmdText.Append("SELECT CP.control_person_id, C.contact_id, C.lastname, C.firstname, ");
            cmdText.Append("C.middlename, C.inn, CP.snils, ");
            cmdText.Append("C.post_index, C.region1, C.city, ");
            cmdText.Append("C.a_address, C.type_id, CP.birthday, ");
            cmdText.Append("C.passport_series, C.passport_number, ");
            cmdText.Append("C.passport_given, C.sex, ");
            cmdText.Append("CP.control_type, CP.start_control_date, ");
            cmdText.Append("CP.finish_control_date, CP.items_data, ");
            cmdText.Append("C.ogrn, C.director, C.post_index2, C.region2, ");
            cmdText.Append("C.city2, C.a_address2, C.phone, C.country, C.country2, ");
            cmdText.Append("CP.control_types_changelog, CP.loaded_info_source, C.id_region, C.id_region_postal ");
            cmdText.Append("FROM ControlPerson CP ");
            cmdText.Append("INNER JOIN Contact C ON C.contact_id = CP.contact_id ");
        }

        #endregion
        #region Добавление КДЛ

        /// <summary>
        /// Добавить ОПОРВ или КЛСД
        /// </summary>
        /// <param name="ds">Набор данных</param>
        public void AddControlPerson(ControlPersonDS ds)
        {
            // control_person_id is not in the column list, so this insert does not send the row's
            // id from the dataset. The inserted values come from the dataset rows rather than from
            // method arguments.
            StringBuilder sbCommandText = new StringBuilder();
            sbCommandText.Append("INSERT INTO ControlPerson (snils, control_type, start_control_date,");
            sbCommandText.Append("finish_control_date, items_data, birthday, manproc_id,contact_id,control_types_changelog,loaded_info_source) ");
            sbCommandText.Append("VALUES (@snils, @control_type, @start_control_date,");
            sbCommandText.Append("@finish_control_date, @items_data, @birthday, @manproc_id,@contact_id,@control_types_changelog,@loaded_info_source)");
            IDbTransaction tr = null;
            try
            {
                using (IDbCommand cmdSave = Connection.CreateCommand())
                {
                    cmdSave.CommandText = sbCommandText.ToString();
                    // The transaction is begun before Update, so every row inserted by one call is
                    // committed or rolled back together. This needs an open connection, and with
                    // SqlClient it also needs no other transaction still pending on that
                    // connection.
                    tr = Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    // The command has to be enlisted explicitly. Providers such as SqlClient
                    // refuse to run a command without its transaction on a connection that has one
                    // pending.
                    cmdSave.Transaction = tr;
                    // Конструирование объектов параметров
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@snils", DbType.String,
                        14, "snils");
                    // Each parameter is created without a value and given the name of a dataset
                    // column, and Update supplies its value from that column for each row sent.
                    // Only @snils is given a non-zero size (14); the others pass 0.
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@control_type", DbType.String, 0,
                        "control_type");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@start_control_date", DbType.Date,
                        0, "start_control_date");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@finish_control_date", DbType.Date, 0,
                        "finish_control_date");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@items_data", DbType.String, 0,
                        "items_data");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@birthday", DbType.Date, 0,
                        "birthday");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@manproc_id", DbType.Guid, 0,
                        "manproc_id");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@contact_id", DbType.Guid, 0,
                        "contact_id");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@control_types_changelog", DbType.String, 0,
                        "control_types_changelog");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@loaded_info_source", DbType.String, 0,
                        "loaded_info_source");
                    var adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Add("Table", "ControlPerson");
                    // Only InsertCommand is set, so the dataset should hold just Added or
                    // Unchanged rows. A Modified or Deleted row would make Update fail for lack of
                    // an update or delete command, and then the whole call is rolled back.
                    adapter.InsertCommand = cmdSave;
                    // Update runs the INSERT once per Added row. After a successful send the
                    // adapter accepts changes by default, so those rows become Unchanged in ds.
                    adapter.Update(ds);
                    tr.Commit();
                }
            }
            catch (Exception ex)
            {
                // tr is still null if the failure happened before BeginTransaction, for example in
                // CreateCommand, so in that case there is nothing to roll back.
                if (tr != null)
                    tr.Rollback();
                throw new ApplicationException("Произошла ошибка при добавлении КДЛ", ex);
            }
        }
        #endregion

        #region Обновление КДЛ
        /// <summary>
        /// Обновить данные контролирующего лица
        /// </summary>
        /// <param name="ds">Набор данных</param>
        public void UpdateControlPerson(ControlPersonDS ds)
        {
            // Every column the insert writes is rewritten here, including manproc_id and
            // contact_id, so an update can move a row to another procedure or contact. The target
            // row is found by control_person_id, so each dataset row must carry that id.
            StringBuilder sbCommandText = new StringBuilder();
            sbCommandText.Append("UPDATE ControlPerson SET snils = @snils,");
            sbCommandText.Append("control_type = @control_type,");
            sbCommandText.Append("start_control_date = @start_control_date,");
            sbCommandText.Append("finish_control_date = @finish_control_date,");
            sbCommandText.Append("items_data = @items_data,");
            sbCommandText.Append("birthday = @birthday,");
            sbCommandText.Append("manproc_id = @manproc_id,");
            sbCommandText.Append("contact_id = @contact_id, ");
            sbCommandText.Append("control_types_changelog = @control_types_changelog, ");
            sbCommandText.Append("loaded_info_source = @loaded_info_source ");
            sbCommandText.Append("WHERE control_person_id = @control_person_id");
            IDbTransaction tr = null;
            try
            {
                using (IDbCommand cmdSave = Connection.CreateCommand())
                {
                    cmdSave.CommandText = sbCommandText.ToString();
                    tr = Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    cmdSave.Transaction = tr;
                    // Конструирование объектов параметров
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@snils", DbType.String,
                        14, "snils");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@control_type", DbType.String, 0,
                        "control_type");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@start_control_date", DbType.Date,
                        0, "start_control_date");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@finish_control_date", DbType.Date, 0,
                        "finish_control_date");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@items_data", DbType.String, 0,
                        "items_data");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@birthday", DbType.Date, 0,
                        "birthday");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@manproc_id", DbType.Guid, 0,
                        "manproc_id");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@contact_id", DbType.Guid, 0,
                        "contact_id");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@control_types_changelog", DbType.String, 0,
                        "control_types_changelog");
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@loaded_info_source", DbType.String, 0,
                        "loaded_info_source");

                    // @control_person_id feeds only the WHERE clause; it is the one parameter that
                    // is not in the SET list.
                    DBCommandsHelper.AddParameterWithoutValue(
                        cmdSave, "@control_person_id", DbType.Int32, 0,
                        "control_person_id");
                    var adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.UpdateCommand = cmdSave;
                    // The same UPDATE command also serves as InsertCommand. A row in Added state
                    // is therefore applied as an UPDATE keyed by its control_person_id and creates
                    // no new record.
                    adapter.InsertCommand = cmdSave;
                    adapter.TableMappings.Add("Table", "ControlPerson");
                    adapter.Update(ds);
                    tr.Commit();
                }
            }
            catch (Exception ex)
            {
                if (tr != null)
                    tr.Rollback();
                throw new ApplicationException("Произошла ошибка при обновлении КДЛ", ex);
            }
        }
        #endregion
        #region Удаление КДЛ
        /// <summary>
        /// Удалить ОПОРВ или КЛСД
        /// </summary>
        /// <param name="controlPersonId">Идентификатор контролирующего лица</param>
        public void DeleteControlPerson(int controlPersonId)
        {
            // Runs outside any transaction and ignores the affected-row count, so deleting an id
            // that does not exist finishes without error. This statement deletes only from
            // ControlPerson.
            string sSQL = "DELETE FROM ControlPerson WHERE control_person_id = @control_person_id";
            try
            {
                using (IDbCommand cmdDel = Connection.CreateCommand())
                {
                    cmdDel.CommandText = sSQL;
                    DBCommandsHelper.AddParameterWithValue(
                        cmdDel, "@control_person_id",
                        DbType.Int32, controlPersonId);
                    cmdDel.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при удалении КДЛ", ex);
            }
        }
        #endregion

        #region Методы привлечения
        /// <summary>
        /// Получить всех КДЛ, которые еще не привлечены к ОА
        /// </summary>
        /// <param name="manprocId">Идентификатор процедуры</param>
        /// <returns>Набор данных</returns>
        public ControlPersonDS GetWithoutProsecution(Guid manprocId)
        {
            // Finds the procedure's control persons that have no ProsecutionControlPerson link.
            // The LEFT JOIN keeps every ControlPerson row, and PCP.control_person_id IS NULL keeps
            // only those where no link matched. Example: persons 4 and 9 with only 4 linked return
            // 9 alone. CP.* brings every ControlPerson column, plus four Contact columns.
            StringBuilder sbSelect = new StringBuilder();
            sbSelect.Append("SELECT CP.*, C.lastname, C.firstname, C.middlename, C.type_id FROM (ControlPerson CP ");
            sbSelect.Append("LEFT JOIN ProsecutionControlPerson PCP ");
            sbSelect.Append("ON PCP.control_person_id = CP.control_person_id) ");
            sbSelect.Append("INNER JOIN Contact C ON C.contact_id = CP.contact_id ");
            sbSelect.Append("WHERE CP.manproc_id = @manproc_id AND PCP.control_person_id IS NULL");
            try
            {
                using (IDbCommand cmdSelect = Connection.CreateCommand())
                {
                    cmdSelect.CommandText = sbSelect.ToString();
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@manproc_id", DbType.Guid, manprocId);
                    ControlPersonDS ds = new ControlPersonDS();
                    var adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Add("Table", "ControlPerson");
                    adapter.SelectCommand = cmdSelect;
                    adapter.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(
                    "Произошла ошибка при получении КДЛов без привлечения", ex);
            }
        }

        /// <summary>
        /// Получить список КДЛ по идентификатору привлечения к ОА
        /// </summary>
        /// <param name="prosecutionId">Идентификатор привлечения</param>
        /// <param name="manprocId">Идентификатор процедуры</param>
        /// <returns>Набор данных</returns>
        public ControlPersonDS GetControlPersonsByProsecution(int prosecutionId, Guid manprocId)
        {
            StringBuilder sbSelect = new StringBuilder();
            // Starts from the link table, so a person appears once for each
            // ProsecutionControlPerson row that pairs them with this prosecution. Every column of
            // both tables is returned, and contact_id occurs in each table and once more through
            // the alias.
            sbSelect.Append("SELECT CP.*,C.contact_id as contact_id, C.* FROM (ProsecutionControlPerson PCP ");
            sbSelect.Append("INNER JOIN ControlPerson CP ON CP.control_person_id = PCP.control_person_id) ");
            sbSelect.Append("INNER JOIN Contact C ON C.contact_id = CP.contact_id ");
            sbSelect.Append("WHERE CP.manproc_id = @manproc_id AND PCP.prosecution_id = @prosecution_id");
            try
            {
                using (IDbCommand cmdSelect = Connection.CreateCommand())
                {
                    cmdSelect.CommandText = sbSelect.ToString();
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@manproc_id", DbType.Guid, manprocId);
                    DBCommandsHelper.AddParameterWithValue(
                        cmdSelect, "@prosecution_id", DbType.Int32, prosecutionId);
                    ControlPersonDS ds = new ControlPersonDS();
                    var adapter = DBCommandsHelper.GetAdapter(Connection);
                    adapter.TableMappings.Add("Table", "ControlPerson");
                    adapter.SelectCommand = cmdSelect;
                    adapter.Fill(ds);
                    return ds;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(
                    "Произошла ошибка при получении КДЛов по идентификатору привлечения", ex);
            }
        }
        #endregion

        #region Копирование

        /// <summary>
        /// Метод копирования КДЛ из одной процедуры в другую
        /// </summary>
        /// <param name="oldManprocId">Идентификатор старой процедуры</param>
        /// <param name="newManprocId">Идентификатор новой процедуры.
        /// В нее  будут скопированы данные</param>
        /// <param name="tr">Объект транзакции</param>
        /// <returns>Список из пар "идентификатор старого КДЛ - идентификатор нового КДЛ"</returns>
        public Dictionary<int, int> CopyControlPersonsToNewProcedure(Guid oldManprocId, Guid newManprocId, IDbTransaction tr)
        {
            // Maps each old control_person_id to the id given to its copy, and it is filled only
            // as copies succeed.
            Dictionary<int, int> dict = new Dictionary<int, int>();
            // Called before the try, so a failure here reaches the caller without the
            // ApplicationException wrapper. The current maximum id is the base from which the new
            // ids are counted.
            int currentId = GetMaxId(tr);
            try
            {
                // All ids are read into a list before any insert runs. That closes the reader
                // before the loop issues commands on the same connection, and rows inserted by the
                // loop are never picked up by the read.
                IEnumerable<int> controlPersonIds = GetControlPersonIds(oldManprocId, tr);
                // The column list is read once for the table and reused for every copied row.
                var columns = DBCommandsHelper.GetTableColumns(tr.Connection, "ControlPerson");
              
                // contactId holds a control_person_id returned by GetControlPersonIds for the old
                // procedure.
                foreach (int contactId in controlPersonIds)
                {
                    Dictionary<string, object> dictTargetColumns = new Dictionary<string, object>();
                    // manproc_id and control_person_id are the two columns given new values for
                    // the copy, and the old control_person_id, passed as the where column, picks
                    // the source row.
                    dictTargetColumns.Add("manproc_id", newManprocId);
                    // ++currentId gives the copies max+1, max+2 and so on, in the order the ids
                    // were read. Example: a maximum of 40 and old ids 3 and 7 give new ids 41 and
                    // 42, and the result is {3:41, 7:42}. Reading the maximum and inserting both
                    // happen inside the caller's transaction tr.
                    dictTargetColumns.Add("control_person_id", ++currentId);
                    Dictionary<string, object> dictWhereColumns = new Dictionary<string, object>();
                    dictWhereColumns.Add("control_person_id", contactId);

                    IDbCommand cmd = CommandController.GetInsertFromSelectCommand(
                        tr.Connection, "ControlPerson", columns, dictTargetColumns, dictWhereColumns);
                    // Enlisting in tr makes the copies part of the caller's transaction. Nothing
                    // here commits or rolls it back, so on failure the caller decides what happens
                    // to rows already copied.
                    cmd.Transaction = tr;
                    using (cmd)
                    {
                        cmd.ExecuteNonQuery();
                    }
                    // The pair is recorded only after its insert succeeds. An old procedure with
                    // no control persons returns an empty dictionary.
                    dict.Add(contactId, currentId);
                }
                return dict;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании данных КДЛ в новую процедуру.", ex);
            }
        }

        /// <summary>
        /// Метод получения списка идентификаторов КДЛ из процедуры
        /// </summary>
        /// <param name="manprocId">Идентификатор процедуры</param>
        /// <param name="tr">Объект транзакции</param>
        /// <returns>Список идентификаторов КДЛ</returns>
        private IEnumerable<int> GetControlPersonIds(Guid manprocId, IDbTransaction tr)
        {
            // Runs on tr.Connection inside tr, so it sees rows the caller's transaction has
            // already written.
            string cmdText = "SELECT control_person_id FROM ControlPerson WHERE manproc_id = @manproc_id";
            IDbCommand cmd = tr.Connection.CreateCommand();
            cmd.CommandText = cmdText;
            cmd.Transaction = tr;

            DBCommandsHelper.AddParameterWithValue(cmd, "@manproc_id", DbType.Guid, manprocId);

            List<int> ids = new List<int>();
            try
            {
                using (cmd)
                {
                    using (IDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            object itemId = dr.GetValue(0);
                            // Convert.ToInt32 accepts whichever integer type the provider returns.
                            // A NULL id would throw there, and the catch below wraps it.
                            ids.Add(Convert.ToInt32(itemId));
                        }
                    }
                }
                return ids;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при получении списка идентификаторов КДЛ.", ex);
            }
        }

        /// <summary>
        /// Метод получения максимально используемого идентификатора в таблице КДЛ
        /// </summary>
        /// <param name="tr">Объект транзакции</param>
        /// <returns>Максимально используемый идентификатор</returns>
        private int GetMaxId(IDbTransaction tr)
        {
            // Reads the highest id in the whole table, not just one procedure's, so copies get ids
            // above every existing row.
            string cmdText = "SELECT MAX(control_person_id) FROM ControlPerson";
            IDbCommand cmd = tr.Connection.CreateCommand();
            cmd.CommandText = cmdText;
            cmd.Transaction = tr;
            using (cmd)
            {
                object obj = cmd.ExecuteScalar();
                // ExecuteScalar gives DBNull.Value when MAX is NULL, as on an empty table, and
                // null when there is no row. Both become 0 here, so the first copied row then gets
                // id 1.
                if (obj != null && obj != DBNull.Value) return Convert.ToInt32(obj);
                return 0;
            }
        }
        #endregion
    }
}
