/*
 * Reads and writes court records stored as rows of the Contact table, marked by a fixed type id,
 * and keeps a cached dataset of them for merging. CourtContactService loads all courts into a
 * CourtDS when it is built. It hands out rows that have an INN as Court models, copies address and
 * revision fields from incoming models onto cached rows matched by INN, and writes the changed
 * rows back through CourtContactDao. Every DAO write runs through a data adapter inside a
 * ReadCommitted transaction on the shared connection, and DAO failures come back wrapped in
 * DAOException. Rows inserted through SaveCourts reach the cache only after Reload.
 */
using GARTARO.Data.CS;
using OBVEVO.Data;
using GARTARO.Data.CS.CourtContact.Dataset;
using GARTARO.Data.CS.CourtContact.Model;
using App.DataExchange;
using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Text;

namespace App.DataExchange
{
    internal class CourtContactDao
    {
        /// <summary>
        /// The DAO never opens, closes or disposes this connection; it creates every command and
        /// transaction directly on it.
        /// </summary>
        private readonly IDbConnection _connection;

        /// <summary>
        /// Type id that marks a Contact row as a court. GetMaxRevision and LoadCourts filter on it,
        /// while inserts take type_id from each row's own column.
        /// </summary>
        public static Guid CourtTypeId = Guid.Parse("00000002-0000-0000-0000-000000000000");

        public CourtContactDao(IDbConnection connection)
        {
            _connection = connection;
        }

        /// <summary>
        /// Returns the highest revision among court contacts, or 0 when there are none. MAX over no
        /// rows yields NULL, and the IsDBNull check maps that to 0. Any other numeric result is
        /// converted to long.
        /// </summary>
        public long GetMaxRevision()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append("SELECT MAX(revision) FROM Contact ");
            stringBuilder.Append("WHERE type_id = @type_id");
            try
            {
                using (IDbCommand dbCommand = _connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    Common.AddParameter(dbCommand, "@type_id", CourtTypeId);
                    object value = dbCommand.ExecuteScalar();
                    if (Common.IsDBNull(value))
                    {
                        return 0L;
                    }
                    return Convert.ToInt64(value);
                }
            }
            catch (Exception ex)
            {
                // Any failure, including a failed conversion, is rethrown as DAOException with the
                // original as the inner exception.
                throw new DAOException("Произошла ошибка при получении максимального значения revision", ex);
            }
        }

        /// <summary>
        /// Fills the Court table of the caller's dataset and returns that same instance rather than
        /// a new one.
        /// </summary>
        public CourtDS LoadCourts(CourtDS courts)
        {
            try
            {
                using (IDbCommand dbCommand = _connection.CreateCommand())
                {
                    dbCommand.CommandText = BuildSelectQuery();
                    Common.AddParameter(dbCommand, "@type_id", CourtTypeId);
                    Common.FillDataSet(dbCommand, "Court", courts);
                    return courts;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении судов", ex);
            }
        }

        /// <summary>
        /// Inserts the Added rows of the Court table. The dataset must hold only added or unchanged
        /// rows, because Modified or Deleted rows would need update or delete commands that this
        /// adapter is not given.
        /// </summary>
        public CourtDS InsertCourts(CourtDS courts)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append("INSERT INTO Contact (");
            stringBuilder.Append("contact_id, type_id, lastname, inn, ");
            stringBuilder.Append("post_index, region1, city, a_address, ");
            stringBuilder.Append("revision, sync_id, ogrn, kpp, number_prefix, ");
            stringBuilder.Append("shortname");
            stringBuilder.Append(") VALUES (");
            stringBuilder.Append("@contact_id, @type_id, @lastname, @inn, ");
            stringBuilder.Append("@post_index, @region1, @city, @a_address, ");
            stringBuilder.Append("@revision, @sync_id, @ogrn, @kpp, @number_prefix, ");
            stringBuilder.Append("@shortname");
            stringBuilder.Append(")");
            IDbTransaction dbTransaction = null;
            try
            {
                using (IDbCommand dbCommand = _connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    // The transaction starts only after the command exists. If BeginTransaction
                    // itself fails, dbTransaction stays null and the catch block skips the
                    // rollback.
                    dbTransaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    dbCommand.Transaction = dbTransaction;
                    // The last argument names the dataset column that supplies each value. The
                    // name column feeds lastname and court_id feeds contact_id, matching the
                    // aliases in BuildSelectQuery.
                    Common.AddParameterWithSize(dbCommand, "@contact_id", DbType.Guid, 0, "court_id");
                    Common.AddParameterWithSize(dbCommand, "@type_id", DbType.Guid, 0, "type_id");
                    Common.AddParameterWithSize(dbCommand, "@lastname", DbType.String, 0, "name");
                    Common.AddParameterWithSize(dbCommand, "@inn", DbType.String, 0, "inn");
                    Common.AddParameterWithSize(dbCommand, "@post_index", DbType.String, 0, "post_index");
                    Common.AddParameterWithSize(dbCommand, "@region1", DbType.String, 0, "region1");
                    Common.AddParameterWithSize(dbCommand, "@city", DbType.String, 0, "city");
                    Common.AddParameterWithSize(dbCommand, "@a_address", DbType.String, 0, "a_address");
                    Common.AddParameterWithSize(dbCommand, "@revision", DbType.Int64, 0, "revision");
                    Common.AddParameterWithSize(dbCommand, "@sync_id", DbType.Guid, 0, "sync_id");
                    Common.AddParameterWithSize(dbCommand, "@ogrn", DbType.String, 0, "ogrn");
                    Common.AddParameterWithSize(dbCommand, "@kpp", DbType.String, 0, "kpp");
                    Common.AddParameterWithSize(dbCommand, "@number_prefix", DbType.String, 255, "number_prefix");
                    Common.AddParameterWithSize(dbCommand, "@shortname", DbType.String, 0, "shortname");
                    IDbDataAdapter dbDataAdapter = Common.CreateDataAdapter(_connection);
                    DataAdapter dataAdapter = dbDataAdapter as DataAdapter;
                    if (dataAdapter != null)
                    {
                        // With acceptance during update turned off, inserted rows stay Added until
                        // the commit succeeds. AcceptChanges afterwards marks them Unchanged, and
                        // after a rollback they remain Added, so the same dataset can be inserted
                        // again.
                        dataAdapter.AcceptChangesDuringUpdate = false;
                    }
                    // Update on a whole DataSet works on the source table named Table; this
                    // mapping points it at the Court table.
                    dbDataAdapter.TableMappings.Add("Table", "Court");
                    dbDataAdapter.InsertCommand = dbCommand;
                    dbDataAdapter.Update(courts);
                    dbTransaction.Commit();
                    courts.Court.AcceptChanges();
                    return courts;
                }
            }
            catch (Exception ex)
            {
                if (dbTransaction != null)
                {
                    dbTransaction.Rollback();
                }
                throw new DAOException("Произошла ошибка при добавлении судов", ex);
            }
        }

        /// <summary>
        /// Writes back the Modified rows of the Court table, matching each row's court_id against
        /// contact_id. Only name, the address fields, revision and number_prefix are written;
        /// type_id, sync_id, ogrn, kpp and shortname keep their stored values.
        /// </summary>
        public CourtDS UpdateCourts(CourtDS courts)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append("UPDATE Contact SET ");
            stringBuilder.Append("lastname = @lastname, inn = @inn, post_index = @post_index, region1 = @region1, city = @city, a_address = @a_address, revision = @revision, number_prefix = @number_prefix ");
            stringBuilder.Append("WHERE contact_id = @court_id");
            IDbTransaction dbTransaction = null;
            try
            {
                using (IDbCommand dbCommand = _connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    dbTransaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    dbCommand.Transaction = dbTransaction;
                    Common.AddParameterWithSize(dbCommand, "@lastname", DbType.String, 0, "name");
                    Common.AddParameterWithSize(dbCommand, "@inn", DbType.String, 0, "inn");
                    Common.AddParameterWithSize(dbCommand, "@post_index", DbType.String, 0, "post_index");
                    Common.AddParameterWithSize(dbCommand, "@region1", DbType.String, 0, "region1");
                    Common.AddParameterWithSize(dbCommand, "@city", DbType.String, 0, "city");
                    Common.AddParameterWithSize(dbCommand, "@a_address", DbType.String, 0, "a_address");
                    Common.AddParameterWithSize(dbCommand, "@revision", DbType.Int64, 0, "revision");
                    Common.AddParameterWithSize(dbCommand, "@number_prefix", DbType.String, 255, "number_prefix");
                    Common.AddParameterWithSize(dbCommand, "@court_id", DbType.Guid, 0, "court_id");
                    IDbDataAdapter dbDataAdapter = Common.CreateDataAdapter(_connection);
                    // Unlike InsertCourts, this adapter keeps its default acceptance behaviour, so
                    // no AcceptChanges call follows the commit.
                    dbDataAdapter.TableMappings.Add("Table", "Court");
                    dbDataAdapter.UpdateCommand = dbCommand;
                    dbDataAdapter.Update(courts);
                    dbTransaction.Commit();
                    return courts;
                }
            }
            catch (Exception ex)
            {
                if (dbTransaction != null)
                {
                    dbTransaction.Rollback();
                }
                throw new DAOException("Произошла ошибка при обновлении судов", ex);
            }
        }

        private string BuildSelectQuery()
        {
            StringBuilder stringBuilder = new StringBuilder();
            // Aliases contact_id to court_id and lastname to name, so the result columns line up
            // with the Court table and with the source columns that the insert and update
            // parameters read.
            stringBuilder.Append("SELECT contact_id as court_id, lastname as name, inn, post_index, region1, city, a_address, revision, number_prefix FROM Contact ");
            stringBuilder.Append("WHERE type_id = @type_id");
            return stringBuilder.ToString();
        }
    }
}

namespace App.DebtorContacts
{
    /// <summary>
    /// Holds the court dataset loaded at construction. Merges and reads work on this cache, not on
    /// fresh queries.
    /// </summary>
    internal class CourtContactService
    {
        private readonly CourtContactDao _dao;
        private CourtDS _courts;
        public CourtContactService(IDbConnection connection)
        {
            _dao = new CourtContactDao(connection);
            _courts = LoadCourtData();
        }

        public long GetMaxRevision()
        {
            return _dao.GetMaxRevision();
        }

        /// <summary>
        /// Updates cached rows from models matched by INN, then saves the whole cache. Rows with no
        /// matching model keep their values, and the name column is never changed here.
        /// </summary>
        public void MergeCourtModels(System.Collections.Generic.IEnumerable<Court> courtModels)
        {    
            foreach (CourtDS.CourtRow courtRow in _courts.Court)
            {
                // Picks the first model with a matching INN; duplicates beyond it are ignored.
                // courtModels is scanned once per court, so it should be a materialised list, not a
                // one-shot sequence.
                var model = courtModels.FirstOrDefault(c => c.INN == courtRow.inn);
                if (model != null)
                {
                    courtRow.a_address = model.Address;
                    courtRow.city = model.City;
                    courtRow.region1 = model.Region;
                    courtRow.post_index = model.PostIndex;
                    courtRow.revision = model.Revision;
                    courtRow.number_prefix = model.NumberPrefix;
                }
            }
            // The adapter sends UPDATE statements only for Modified rows, so rows the loop did not
            // touch are not written unless they were already modified.
            _dao.UpdateCourts(_courts);
        }

        /// <summary>
        /// Inserts the caller's dataset directly. The cached _courts is not refreshed, so GetCourts
        /// and MergeCourtModels see the new rows only after Reload.
        /// </summary>
        public void SaveCourts(CourtDS courts)
        {
            _dao.InsertCourts(courts);
        }

        /// <summary>
        /// Rows are filtered and mapped only when the result is enumerated, against the dataset
        /// cached at call time. A later Reload does not change a sequence already returned, but
        /// edits to those rows do. The null check runs first, so rows without an INN are skipped
        /// before inn is read.
        /// </summary>
        public System.Collections.Generic.IEnumerable<Court> GetCourts()
        {
            return from g in _courts.Court
                   where !g.IsinnNull() && !string.IsNullOrEmpty(g.inn)
                   select GARTARO.Data.CS.CourtContact.Mapping.CourtMapper.Map(g);
        }

        /// <summary>
        /// Replaces the cache with a fresh dataset; any unsaved changes in the old one are dropped.
        /// </summary>
        public void Reload()
        {
            _courts = LoadCourtData();
        }

        private CourtDS LoadCourtData()
        {
            CourtDS CourtDS = new CourtDS();
            _dao.LoadCourts(CourtDS);
            return CourtDS;
        }
    }
}
