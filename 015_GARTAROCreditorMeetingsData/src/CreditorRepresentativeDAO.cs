/*
 * Stores and reads the representatives of meeting participants in the AssemblyRepresentative
 * table, converting between table rows and CreditorRepresentative objects through
 * CreditorRepresentativeMapper. Create inserts one new row with a fresh id. The four Get methods
 * run the same column list with different filters and map every returned row. UpdateRepresentative
 * rewrites only the name and document, and DeleteRepresentativeById removes one row by id. Each
 * method logs a failure and rethrows it wrapped, with the original as the inner exception; the
 * write methods run in the caller's transaction and neither commit nor roll it back.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.CreditorMeetings.Data.DataSet;
using GARTARO.CreditorMeetings.Data.Interfaces;
using OBVEVO.Domain.CreditorMeetings;
using log4net;

namespace GARTARO.CreditorMeetings.Data
{
    /// <summary>
    /// Holds no per-call state of its own: every method builds its SQL text and data set fresh on
    /// each call.
    /// </summary>
    public class CreditorRepresentativeDAO : BaseDAO, ICreditorRepresentativeDAO
    {
        #region Fields

        private static readonly ILog _log = LogManager.GetLogger(typeof(CreditorRepresentativeDAO));

        #endregion

        #region Constructor

        public CreditorRepresentativeDAO(IDbConnection conn) : base(conn)
        {
            // Fill with no table name loads into the default source table "Table"; this mapping
            // sends those rows to the AssemblyRepresentative table that the result loops read.
            da.TableMappings.Add("Table", "AssemblyRepresentative");
        }

        #endregion

        /// <summary>
        /// Создать запись
        /// </summary>
        public Guid Create(CreditorRepresentative cr, IDbTransaction tr)
        {
            // The insert lists all seven columns; the parameters below are tied to row columns of
            // the same names rather than given values.
            StringBuilder cmdText = new StringBuilder();
            cmdText.Append("INSERT INTO AssemblyRepresentative (");
            cmdText.Append("repr_id, ");
            cmdText.Append("manproc_id, ");
            cmdText.Append("debtor_id, ");
            cmdText.Append("creditor_contact_id, ");
            cmdText.Append("name, ");
            cmdText.Append("status, ");
            cmdText.Append("document ");
            cmdText.Append(") VALUES ( ");
            cmdText.Append("@repr_id, ");
            cmdText.Append("@manproc_id, ");
            cmdText.Append("@debtor_id, ");
            cmdText.Append("@creditor_contact_id, ");
            cmdText.Append("@name, ");
            cmdText.Append("@status, ");
            cmdText.Append("@document)");

            CreditorRepresentativeDS ds = new CreditorRepresentativeDS();

            try
            {
                using (da.InsertCommand = _conn.CreateCommand())
                {
                    CreditorRepresentativeDS.AssemblyRepresentativeRow  row = ds.AssemblyRepresentative.NewAssemblyRepresentativeRow();

                    // The id is generated here and written into the caller's object before
                    // mapping, so the inserted row, the returned value and cr all carry the same
                    // id. If the insert then fails, cr.Id still holds this new value although no
                    // row was stored.
                    cr.Id = Guid.NewGuid();

                    CreditorRepresentativeMapper.Map(row, cr);

                    // Adding the row puts it in the Added state, which is what makes the Update
                    // call below run the insert command for it.
                    ds.AssemblyRepresentative.AddAssemblyRepresentativeRow(row);

                    da.InsertCommand.CommandText = cmdText.ToString();
                    // Enlists the insert in the caller's transaction; tr must belong to the same
                    // connection that created the command.
                    da.InsertCommand.Transaction = tr;
                    // These parameters carry no value: each names a source column, and during
                    // Update the value is read from that column of the row being inserted.
                    da.InsertCommand.AddParameterWithoutValue("@repr_id", DbType.Guid, 0, "repr_id", _dbParamExtension);
                    da.InsertCommand.AddParameterWithoutValue("@manproc_id", DbType.Guid, 0, "manproc_id", _dbParamExtension);
                    da.InsertCommand.AddParameterWithoutValue("@debtor_id", DbType.Guid, 0, "debtor_id", _dbParamExtension);
                    da.InsertCommand.AddParameterWithoutValue("@creditor_contact_id", DbType.Guid, 0, "creditor_contact_id", _dbParamExtension);
                    da.InsertCommand.AddParameterWithoutValue("@name", DbType.String, 0, "name", _dbParamExtension);
                    da.InsertCommand.AddParameterWithoutValue("@status", DbType.Int32, 0, "status", _dbParamExtension);
                    da.InsertCommand.AddParameterWithoutValue("@document", DbType.String, 0, "document", _dbParamExtension);

                    // Inserts the single Added row. On success the generated id is returned; on
                    // failure the wrapped exception below is thrown instead.
                    da.Update(ds);
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при создании записи о представителе участника собрания в БД: {0}", ex);
                throw new Exception("Ошибка при создании записи о представителе участника собрания в БД", ex);
            }

            return cr.Id;
        }

        /// <summary>
        /// Получить всех представителей по ИД должника
        /// </summary>
        public IList<CreditorRepresentative> GetAllByDebtorId(Guid debtorId)
        {
            // Selects every representative recorded for the debtor, across all of its procedures.
            StringBuilder cmdText = new StringBuilder();
            cmdText.Append("SELECT ");
            cmdText.Append("repr_id, ");
            cmdText.Append("manproc_id, ");
            cmdText.Append("debtor_id, ");
            cmdText.Append("creditor_contact_id, ");
            cmdText.Append("name, ");
            cmdText.Append("status, ");
            cmdText.Append("document ");
            cmdText.Append("FROM AssemblyRepresentative ");
            cmdText.Append("WHERE debtor_id = @debtor_id");

            List<CreditorRepresentative> result = new List<CreditorRepresentative>();

            // A fresh data set per call keeps rows from earlier calls out of the result.
            CreditorRepresentativeDS ds = new CreditorRepresentativeDS();

            try
            {
                using (da.SelectCommand = _conn.CreateCommand())
                {

                    da.SelectCommand.CommandText = cmdText.ToString();
                    da.SelectCommand.AddParameterWithValue("@debtor_id", DbType.Guid, debtorId, _dbParamExtension);

                    // Rows land in the AssemblyRepresentative table through the mapping registered
                    // in the constructor.
                    da.Fill(ds);
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при получении списока всех представителей всех кредиторов участников собраний по должнику: {0}", ex);
                throw new Exception(String.Format("Ошибка при получении списока всех представителей всех кредиторов участников собраний по должнику"), ex);
            }

            // Mapping runs outside the try block, so an error raised in
            // CreditorRepresentativeMapper reaches the caller unwrapped and unlogged. No matching
            // rows gives an empty list, not null.
            foreach (var row in ds.AssemblyRepresentative)
            {
                result.Add(CreditorRepresentativeMapper.Map(row));
            }

            return result;
        }

        /// <summary>
        /// Получить всех представителей по ИД должника и ИД контакта
        /// </summary>
        public IList<CreditorRepresentative> GetByDebtorIdByCreditorContactId(Guid debtorId, Guid creditorContactId)
        {
            // Same columns, narrowed to one creditor contact of the debtor; a row must match both
            // conditions.
            StringBuilder cmdText = new StringBuilder();
            cmdText.Append("SELECT ");
            cmdText.Append("repr_id, ");
            cmdText.Append("manproc_id, ");
            cmdText.Append("debtor_id, ");
            cmdText.Append("creditor_contact_id, ");
            cmdText.Append("name, ");
            cmdText.Append("status, ");
            cmdText.Append("document ");
            cmdText.Append("FROM AssemblyRepresentative ");
            cmdText.Append("WHERE debtor_id = @debtor_id AND creditor_contact_id = @creditor_contact_id");

            List<CreditorRepresentative> result = new List<CreditorRepresentative>();

            CreditorRepresentativeDS ds = new CreditorRepresentativeDS();

            try
            {
                using (da.SelectCommand = _conn.CreateCommand())
                {

                    da.SelectCommand.CommandText = cmdText.ToString();
                    da.SelectCommand.AddParameterWithValue("@debtor_id", DbType.Guid, debtorId, _dbParamExtension);
                    da.SelectCommand.AddParameterWithValue("@creditor_contact_id", DbType.Guid, creditorContactId, _dbParamExtension);
                    
                    da.Fill(ds);
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при получении списка всех представителей кредитора участника собраний по должнику и контрагенту: {0}", ex);
                throw new Exception(String.Format("Ошибка при получении списка всех представителей кредитора участника собраний по должнику и контрагенту"), ex);
            }

            // The list may hold several representatives for the contact, or none.
            foreach (var row in ds.AssemblyRepresentative)
            {
                result.Add(CreditorRepresentativeMapper.Map(row));
            }

            return result;
        }

        /// <summary>
        /// Получить всех представителей по ИД процедуры
        /// </summary>
        public IList<CreditorRepresentative> GetAllByManProcId(Guid manProcId)
        {
            // Filters by procedure instead of debtor, so representatives of the same debtor in
            // other procedures are left out.
            StringBuilder cmdText = new StringBuilder();
            cmdText.Append("SELECT ");
            cmdText.Append("repr_id, ");
            cmdText.Append("manproc_id, ");
            cmdText.Append("debtor_id, ");
            cmdText.Append("creditor_contact_id, ");
            cmdText.Append("name, ");
            cmdText.Append("status, ");
            cmdText.Append("document ");
            cmdText.Append("FROM AssemblyRepresentative ");
            cmdText.Append("WHERE manproc_id = @manproc_id");

            List<CreditorRepresentative> result = new List<CreditorRepresentative>();

            CreditorRepresentativeDS ds = new CreditorRepresentativeDS();

            try
            {
                using (da.SelectCommand = _conn.CreateCommand())
                {

                    da.SelectCommand.CommandText = cmdText.ToString();
                    da.SelectCommand.AddParameterWithValue("@manproc_id", DbType.Guid, manProcId, _dbParamExtension);

                    da.Fill(ds);
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при получении списка всех представителей всех кредиторов участников собрания по процедуре: {0}", ex);
                throw new Exception(String.Format("Ошибка при получении списка всех представителей всех кредиторов участников собрания по процедуре"), ex);
            }

            foreach (var row in ds.AssemblyRepresentative)
            {
                result.Add(CreditorRepresentativeMapper.Map(row));
            }

            return result;
        }

        /// <summary>
        /// Получить всех представителей по ИД процедуры и ИД контакта
        /// </summary>
        public IList<CreditorRepresentative> GetByManProcIdByCreditorContactId(Guid manProcId, Guid creditorContactId)
        {
            // Narrows the procedure filter to one creditor contact; a row must match both
            // conditions.
            StringBuilder cmdText = new StringBuilder();
            cmdText.Append("SELECT ");
            cmdText.Append("repr_id, ");
            cmdText.Append("manproc_id, ");
            cmdText.Append("debtor_id, ");
            cmdText.Append("creditor_contact_id, ");
            cmdText.Append("name, ");
            cmdText.Append("status, ");
            cmdText.Append("document ");
            cmdText.Append("FROM AssemblyRepresentative ");
            cmdText.Append("WHERE manproc_id = @manproc_id AND creditor_contact_id = @creditor_contact_id");

            List<CreditorRepresentative> result = new List<CreditorRepresentative>();

            CreditorRepresentativeDS ds = new CreditorRepresentativeDS();

            try
            {
                using (da.SelectCommand = _conn.CreateCommand())
                {

                    da.SelectCommand.CommandText = cmdText.ToString();
                    da.SelectCommand.AddParameterWithValue("@manproc_id", DbType.Guid, manProcId, _dbParamExtension);
                    da.SelectCommand.AddParameterWithValue("@creditor_contact_id", DbType.Guid, creditorContactId, _dbParamExtension);

                    da.Fill(ds);
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при получении списка представителей участника собрания по процедуре: {0}", ex);
                throw new Exception(String.Format("Ошибка при получении списка представителей участника собрания по процедуре"), ex);
            }

            foreach (var row in ds.AssemblyRepresentative)
            {
                result.Add(CreditorRepresentativeMapper.Map(row));
            }

            return result;
        }

        /// <summary>
        /// Обновить данные о представителе
        /// </summary>
        public bool UpdateRepresentative(CreditorRepresentative cr, IDbTransaction tr)
        {
            // Only name and document change; repr_id, procedure, debtor, contact and status keep
            // their stored values.
            StringBuilder cmdText = new StringBuilder();
            cmdText.Append("UPDATE AssemblyRepresentative SET ");
            cmdText.Append("name = @name, ");
            cmdText.Append("document = @document ");
            cmdText.Append("WHERE repr_id = @repr_id");

            try
            {
                using (da.UpdateCommand = _conn.CreateCommand())
                {

                    da.UpdateCommand.CommandText = cmdText.ToString();
                    da.UpdateCommand.Transaction = tr;
                    // A FullName equal to the fixed placeholder text is written as NULL instead of
                    // being stored as a name; any other value is written as given.
                    da.UpdateCommand.AddParameterWithValue("@name", DbType.String, cr.FullName == "ФИО представителя не указано" ? (object)DBNull.Value : cr.FullName, _dbParamExtension);
                    // The document follows the same rule with its own placeholder text.
                    da.UpdateCommand.AddParameterWithValue("@document", DbType.String, cr.Document == "Реквизиты документа не указаны" ? (object)DBNull.Value : cr.Document, _dbParamExtension);
                    da.UpdateCommand.AddParameterWithValue("@repr_id", DbType.Guid, cr.Id, _dbParamExtension);

                    // The affected-row count is discarded, so true is returned even when no row
                    // has this repr_id; failures surface as the wrapped exception, never as false.
                    da.UpdateCommand.ExecuteNonQuery();
                }

                return true;
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при обновлении данных о представителе участника собрания: {0}", ex);
                throw new Exception(String.Format("Ошибка при обновлении данных о представителе участника собрания"), ex);
            }
        }

        /// <summary>
        /// Удалить представителя по его ИД
        /// </summary>
        public bool DeleteRepresentativeById(Guid representativeId, IDbTransaction tr)
        {
            // Deletes by repr_id only, inside the caller's transaction.
            StringBuilder cmdText = new StringBuilder();

            cmdText.Append("DELETE FROM AssemblyRepresentative ");
            cmdText.Append("WHERE ");
            cmdText.Append("repr_id = @repr_id");

            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.Transaction = tr;
                    cmd.CommandText = cmdText.ToString();
                    cmd.AddParameterWithValue("@repr_id", DbType.Guid, representativeId, _dbParamExtension);

                    // Rows affected are not checked, so deleting an id that does not exist still
                    // returns true.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при удалении представителя участника собрания: {0}", ex);
                throw new Exception(String.Format("Ошибка при удалении представителя участника собрания"), ex);
            }

            return true;
        }
        
        
    }
}
