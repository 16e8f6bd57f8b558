/*
 * Wraps one IDbDataAdapter on a connection to read and write the representatives table through a
 * typed RepresentativeDataSet. The constructor creates the adapter and maps a source table name to
 * the dataset table. Fetch fills a fresh dataset with a select query; Insert, Update and Delete
 * put commands on the adapter, build their SQL from StringTable fragments, bind parameters to row
 * source columns and let the adapter apply the pending row changes. Every command is enlisted in
 * the caller's transaction when one is passed. Failures are logged and rethrown as a new Exception
 * holding only a formatted message. Repository uses Fetch and Update.
 */
using System;
using System.Data;
using GARTARO.Settings;
using App.DocumentScanning;
using App.Resources;
using log4net;

namespace App.Mail.Tracking
{
    /// <summary>
    /// The adapter's command properties are replaced on every call, so one instance must not serve
    /// two calls at once.
    /// </summary>
    internal sealed class TableAdapter
    {
        private readonly IDbConnection _connection;
        private IDbDataAdapter _adapter;

        private static readonly ILog Log = LogManager.GetLogger(typeof(TableAdapter));

        public TableAdapter(IDbConnection connection)
        {
            _connection = connection;
            _adapter = DatabaseHelpers.CreateAdapter(_connection);
            // Maps the adapter's source table name to a dataset table name, so Fill and Update
            // work on the typed table rather than a default-named one.
            _adapter.TableMappings.Add(StringTable.ui(), StringTable.CPU());
        }

        /// <summary>
        /// Returns a new dataset on every call; filled rows start Unchanged, so later edits are
        /// tracked as Modified, Deleted or Added for Update.
        /// </summary>
        public RepresentativeDataSet Fetch(IDbTransaction transaction = null)
        {
            RepresentativeDataSet dataSet = new RepresentativeDataSet();
            var sql = new System.Text.StringBuilder();
            sql.Append(StringTable.CPv());
            // The second fragment is formatted with the same table name that the constructor's
            // mapping uses.
            sql.Append(string.Format(StringTable.CPW(), StringTable.CPU()));
            try
            {
                using IDbCommand command = _adapter.SelectCommand = _connection.CreateCommand();
                _adapter.SelectCommand.CommandText = sql.ToString();
                // Enlisting lets the read run inside the caller's transaction, as SaveChanges
                // needs for its read-modify-write.
                if (transaction != null)
                {
                    _adapter.SelectCommand.Transaction = transaction;
                }
                _adapter.Fill(dataSet);
                return dataSet;
            }
            catch (Exception ex)
            {
                string message = string.Format(StringTable.CPw(), ex.Message);
                Log.Error(message, ex);
                // The rethrown exception carries only the message; the original exception goes
                // only to the log.
                throw new Exception(message);
            }
        }

        /// <summary>
        /// Sends only the Added rows, working on a copy rather than on the dataset itself.
        /// </summary>
        public void Insert(RepresentativeDataSet dataSet, IDbTransaction transaction = null)
        {
            try
            {
                using (_adapter.InsertCommand = _connection.CreateCommand())
                {
                    if (transaction != null)
                    {
                        _adapter.InsertCommand.Transaction = transaction;
                    }
                    _adapter.InsertCommand.CommandText = BuildInsertSql();
                    // Integer id parameter bound to the source column of the same name; the
                    // adapter takes its value from each row it sends.
                    DatabaseHelpers.AddSizedParameter(_adapter.InsertCommand, StringTable.CPX(), DbType.Int32, int.MaxValue, StringTable.CPX());
                    AddSourceColumnParameters(_adapter.InsertCommand);
                    DataTable added = dataSet.Representatives.GetChanges(DataRowState.Added);
                    // GetChanges returns null when there are no Added rows, and then no database
                    // call is made.
                    if (added != null)
                    {
                        // GetChanges copies the rows into a new table, so the original rows keep
                        // their Added state after this call.
                        DataSet changes = new DataSet();
                        changes.Tables.Add(added);
                        _adapter.Update(changes);
                    }
                }
            }
            catch (Exception ex)
            {
                string message = string.Format(StringTable.CPx(), StringTable.CPU(), ex.Message);
                Log.Error(message, ex);
                throw new Exception(message);
            }
        }

        /// <summary>
        /// The three change sets are computed only to decide which commands to build; a dataset
        /// just returned by Fetch has none, so the method returns early.
        /// </summary>
        public void Update(RepresentativeDataSet dataSet, IDbTransaction transaction = null)
        {
            DataTable modified = dataSet.Representatives.GetChanges(DataRowState.Modified);
            DataTable deleted = dataSet.Representatives.GetChanges(DataRowState.Deleted);
            DataTable added = dataSet.Representatives.GetChanges(DataRowState.Added);
            if (modified == null && deleted == null && added == null)
            {
                return;
            }
            try
            {
                if (modified != null)
                {
                    // A command is built only for a kind of change that exists; the adapter needs
                    // a command for each kind of row it meets, and all three present kinds get
                    // one.
                    _adapter.UpdateCommand = _connection.CreateCommand();
                    if (transaction != null)
                    {
                        _adapter.UpdateCommand.Transaction = transaction;
                    }
                    _adapter.UpdateCommand.CommandText = BuildUpdateSql();
                    AddSourceColumnParameters(_adapter.UpdateCommand);
                    // The id parameter comes after the source-column parameters here but before
                    // them in the insert command; with providers that bind by position the order
                    // has to match the placeholders in the corresponding SQL text.
                    DatabaseHelpers.AddSizedParameter(_adapter.UpdateCommand, StringTable.CPX(), DbType.Int32, int.MaxValue, StringTable.CPX());
                }
                if (deleted != null)
                {
                    _adapter.DeleteCommand = _connection.CreateCommand();
                    if (transaction != null)
                    {
                        _adapter.DeleteCommand.Transaction = transaction;
                    }
                    _adapter.DeleteCommand.CommandText = BuildDeleteSql();
                    DatabaseHelpers.AddSizedParameter(_adapter.DeleteCommand, StringTable.CPX(), DbType.Int32, int.MaxValue, StringTable.CPX());
                }
                if (added != null)
                {
                    _adapter.InsertCommand = _connection.CreateCommand();
                    if (transaction != null)
                    {
                        _adapter.InsertCommand.Transaction = transaction;
                    }
                    _adapter.InsertCommand.CommandText = BuildInsertSql();
                    DatabaseHelpers.AddSizedParameter(_adapter.InsertCommand, StringTable.CPX(), DbType.Int32, int.MaxValue, StringTable.CPX());
                    AddSourceColumnParameters(_adapter.InsertCommand);
                }
                // One adapter call processes every changed row; rows the adapter sends
                // successfully are accepted and become Unchanged afterward, by the adapter's
                // default behaviour.
                _adapter.Update(dataSet);
            }
            catch (Exception ex)
            {
                string message = string.Format(StringTable.CPY(), StringTable.CPU(), ex.Message);
                Log.Error(message, ex);
                throw new Exception(message);
            }
            finally
            {
                // Runs whether or not the update succeeded; the adapter properties still refer to
                // the disposed commands afterward.
                _adapter.UpdateCommand?.Dispose();
                _adapter.DeleteCommand?.Dispose();
                _adapter.InsertCommand?.Dispose();
            }
        }

        /// <summary>
        /// Makes a database call only when the dataset has Deleted rows.
        /// </summary>
        public void Delete(RepresentativeDataSet dataSet, IDbTransaction transaction = null)
        {
            try
            {
                using (_adapter.DeleteCommand = _connection.CreateCommand())
                {
                    if (transaction != null)
                    {
                        _adapter.DeleteCommand.Transaction = transaction;
                    }
                    _adapter.DeleteCommand.CommandText = BuildDeleteSql();
                    // The id is the only parameter bound for deletes, so rows are removed by their
                    // id value.
                    DatabaseHelpers.AddSizedParameter(_adapter.DeleteCommand, StringTable.CPX(), DbType.Int32, int.MaxValue, StringTable.CPX());
                    if (dataSet.Representatives.GetChanges(DataRowState.Deleted) != null)
                    {
                        _adapter.Update(dataSet);
                    }
                }
            }
            catch (Exception ex)
            {
                string message = string.Format(StringTable.CPy(), StringTable.CPU(), ex.Message);
                Log.Error(message, ex);
                throw new Exception(message);
            }
        }

        /// <summary>
        /// Delete text from four fragments; the Clk fragment is shared with the update text, and
        /// the id is its only bound parameter.
        /// </summary>
        private string BuildDeleteSql()
        {
            var sql = new System.Text.StringBuilder();
            sql.Append(StringTable.CPZ());
            sql.Append(StringTable.CPz());
            sql.Append(StringTable.Clk());
            sql.Append(StringTable.CpA());
            return sql.ToString();
        }

        /// <summary>
        /// Update text assembled from sixteen fragments in order, with the mapped table name
        /// second, and the Clk fragment shared with the delete text.
        /// </summary>
        private string BuildUpdateSql()
        {
            var sql = new System.Text.StringBuilder();
            sql.Append(StringTable.Cpa());
            sql.Append(StringTable.CPU());
            sql.Append(StringTable.CpB());
            sql.Append(StringTable.Cpb());
            sql.Append(StringTable.CpC());
            sql.Append(StringTable.Cpc());
            sql.Append(StringTable.CpD());
            sql.Append(StringTable.Cpd());
            sql.Append(StringTable.CpE());
            sql.Append(StringTable.Cpe());
            sql.Append(StringTable.CpF());
            sql.Append(StringTable.Cpf());
            sql.Append(StringTable.CpG());
            sql.Append(StringTable.Clk());
            sql.Append(StringTable.Cpg());
            sql.Append(StringTable.aeE());
            return sql.ToString();
        }

        /// <summary>
        /// Insert text assembled in a fixed order; the fragment order has to agree with the
        /// parameters the insert command binds.
        /// </summary>
        private string BuildInsertSql()
        {
            var sql = new System.Text.StringBuilder();
            sql.Append(StringTable.CpH());
            sql.Append(StringTable.CPU());
            sql.Append(StringTable.VK());
            sql.Append(StringTable.Cph());
            sql.Append(StringTable.Ckn());
            sql.Append(StringTable.CpI());
            sql.Append(StringTable.Cpi());
            sql.Append(StringTable.CpJ());
            sql.Append(StringTable.Cpj());
            sql.Append(StringTable.CpK());
            sql.Append(StringTable.Cpk());
            sql.Append(StringTable.CpL());
            sql.Append(StringTable.Cpl());
            sql.Append(StringTable.bQI());
            sql.Append(StringTable.aB());
            sql.Append(StringTable.CpM());
            sql.Append(StringTable.nx());
            sql.Append(StringTable.Cpm());
            sql.Append(StringTable.CpN());
            sql.Append(StringTable.Cpn());
            sql.Append(StringTable.CpO());
            sql.Append(StringTable.Cpo());
            sql.Append(StringTable.CpP());
            sql.Append(StringTable.Cpp());
            sql.Append(StringTable.CpQ());
            sql.Append(StringTable.Cpq());
            sql.Append(StringTable.CpR());
            sql.Append(StringTable.aDc());
            sql.Append(StringTable.Cpr());
            return sql.ToString();
        }

        /// <summary>
        /// Binds values from one CompanyDetails object, each converted by
        /// DatabaseHelpers.ToDbValue, instead of taking them from row source columns; the fields
        /// come in the same order as the row copy in RepositoryExtensions.AddRecord.
        /// </summary>
        private void AddRecordParameters(IDbCommand command, CompanyDetails record)
        {
            DatabaseHelpers.AddParameter(command, StringTable.CpS(), DatabaseHelpers.ToDbValue(record.FullName));
            DatabaseHelpers.AddParameter(command, StringTable.Cps(), DatabaseHelpers.ToDbValue(record.ShortName));
            DatabaseHelpers.AddParameter(command, StringTable.acy(), DatabaseHelpers.ToDbValue(record.Inn));
            DatabaseHelpers.AddParameter(command, StringTable.aDM(), DatabaseHelpers.ToDbValue(record.Ogrn));
            DatabaseHelpers.AddParameter(command, StringTable.CpT(), DatabaseHelpers.ToDbValue(record.Okpo));
            DatabaseHelpers.AddParameter(command, StringTable.Cpt(), DatabaseHelpers.ToDbValue(record.PersonName));
            DatabaseHelpers.AddParameter(command, StringTable.CpU(), DatabaseHelpers.ToDbValue(record.Address));
            DatabaseHelpers.AddParameter(command, StringTable.Cpu(), DatabaseHelpers.ToDbValue(record.FullAddress));
            DatabaseHelpers.AddParameter(command, StringTable.CFQ(), DatabaseHelpers.ToDbValue(record.Region));
            DatabaseHelpers.AddParameter(command, StringTable.aDc(), DatabaseHelpers.ToDbValue(record.Bik));
        }

        /// <summary>
        /// Ten string parameters, each tied to the source column of the same name, so the adapter
        /// reads every row's current value for that column when it runs the command; the sizes
        /// given are 0, 255, 12, 20, 50, 255, 255, 0, 255 and 9.
        /// </summary>
        private void AddSourceColumnParameters(IDbCommand command)
        {
            DatabaseHelpers.AddSizedParameter(command, StringTable.aii(), DbType.String, 0, StringTable.aii());
            DatabaseHelpers.AddSizedParameter(command, StringTable.aqR(), DbType.String, 255, StringTable.aqR());
            DatabaseHelpers.AddSizedParameter(command, StringTable.LocalText702(), DbType.String, 12, StringTable.LocalText702());
            DatabaseHelpers.AddSizedParameter(command, StringTable.LocalText703(), DbType.String, 20, StringTable.LocalText703());
            DatabaseHelpers.AddSizedParameter(command, StringTable.Bew(), DbType.String, 50, StringTable.Bew());
            DatabaseHelpers.AddSizedParameter(command, StringTable.CpV(), DbType.String, 255, StringTable.CpV());
            DatabaseHelpers.AddSizedParameter(command, StringTable.WD(), DbType.String, 255, StringTable.WD());
            DatabaseHelpers.AddSizedParameter(command, StringTable.Cpv(), DbType.String, 0, StringTable.Cpv());
            DatabaseHelpers.AddSizedParameter(command, StringTable.bEP(), DbType.String, 255, StringTable.bEP());
            DatabaseHelpers.AddSizedParameter(command, StringTable.bQI(), DbType.String, 9, StringTable.bQI());
        }
    }
}
