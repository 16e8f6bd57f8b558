/*
 * Reads and writes the MajorBank table through one IDbDataAdapter built for the given connection.
 * Fetch fills a typed MajorBankDS with every row of the table. Insert, Update and Delete each put
 * freshly created commands on that shared adapter, enlist them in the caller's transaction when
 * one is given, and let the adapter send the dataset's pending row changes. The SQL text comes
 * from the private SQL builders and the column parameters from AddParameters, so the placeholders
 * in each statement must match the parameters added for it. Each public method logs a failure and
 * rethrows it as a plain Exception whose message names the operation.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Text;
using log4net;

namespace BuildingData
{
    internal sealed class MajorBankTableAdapter
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(MajorBankTableAdapter));

        private readonly IDbConnection _connection;

        /// <summary>
        /// Shared by all four operations; each call assigns the command it needs, and commands set
        /// by one call stay on the adapter afterwards.
        /// </summary>
        private IDbDataAdapter _adapter;

        public MajorBankTableAdapter(IDbConnection connection)
        {
            _connection = connection;
            _adapter = GARTARO.Data.CS.Common.CreateDataAdapter(_connection);
            // Fill names its first result table "Table" by default; this mapping sends those rows
            // into the typed MajorBank table, and Update uses the same mapping to find that table
            // again when saving.
            _adapter.TableMappings.Add("Table", "MajorBank");
        }

        public OBVEVO.Data.MajorBankDS Fetch(IDbTransaction transaction = null)
        {
            OBVEVO.Data.MajorBankDS dataSet = new OBVEVO.Data.MajorBankDS();
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append("SELECT * ");
            // The table name is a fixed literal, so the statement text never contains caller data.
            stringBuilder.Append(string.Format("FROM {0} ", "MajorBank"));
            try
            {
                // The new command is both the adapter's SelectCommand and the using variable, so
                // Fill runs with it inside the block and it is disposed when the block ends.
                using (IDbCommand selectCommand = _adapter.SelectCommand = _connection.CreateCommand())
                {
                    _adapter.SelectCommand.CommandText = stringBuilder.ToString();
                    // With no transaction the command runs on the connection on its own; with one,
                    // the read sees that transaction's uncommitted work.
                    if (transaction != null)
                    {
                        _adapter.SelectCommand.Transaction = transaction;
                    }

                    _adapter.Fill(dataSet);
                }

                return dataSet;
            }
            catch (Exception ex)
            {
                string text = string.Format("Ошибка при получении списка крупных банков: {0}", ex.Message);
                Log.Error(text, ex);
                // Callers get only the message text, with the driver's text appended; the original
                // exception and its stack trace reach only the log written on the line above.
                throw new Exception(text);
            }
        }

        public void Insert(OBVEVO.Data.MajorBankDS dataSet, IDbTransaction transaction = null)
        {
            try
            {
                using (IDbCommand insertCommand = _adapter.InsertCommand = _connection.CreateCommand())
                {
                    if (transaction != null)
                    {
                        _adapter.InsertCommand.Transaction = transaction;
                    }

                    _adapter.InsertCommand.CommandText = GetInsertSql();
                    // The key parameter is added before the column parameters, matching the
                    // position of major_bank_id at the start of the INSERT column list.
                    GARTARO.Data.CS.Common.AddParameterWithSize(_adapter.InsertCommand, "major_bank_id", DbType.Int32, int.MaxValue, "major_bank_id");
                    AddParameters(_adapter.InsertCommand);
                    // Only rows in the Added state are sent; modified and deleted rows are left
                    // for Update and Delete.
                    DataTable changes = dataSet.MajorBank.GetChanges(DataRowState.Added);
                    // GetChanges returns null when there are no added rows, and in that case
                    // nothing is sent.
                    if (changes != null)
                    {
                        // The changes table keeps the name MajorBank, so the adapter finds it
                        // through the "Table" to "MajorBank" mapping even inside a new DataSet.
                        _adapter.Update(new DataSet { Tables = { changes } });
                    }
                }
            }
            catch (Exception ex)
            {
                string text = string.Format("Ошибка при создании записи таблицы {0}: {1}", "MajorBank", ex.Message);
                Log.Error(text, ex);
                throw new Exception(text);
            }
        }

        public void Update(OBVEVO.Data.MajorBankDS dataSet, IDbTransaction transaction = null)
        {
            // These three row-state snapshots decide which commands must be built before the
            // adapter walks the dataset.
            DataTable changes = dataSet.MajorBank.GetChanges(DataRowState.Modified);
            DataTable changes2 = dataSet.MajorBank.GetChanges(DataRowState.Deleted);
            DataTable changes3 = dataSet.MajorBank.GetChanges(DataRowState.Added);
            // With no pending changes the method returns without creating commands or touching the
            // database.
            if (changes == null && changes2 == null && changes3 == null)
            {
                return;
            }

            try
            {
                // A command is built only for a row state that is present, because the adapter
                // needs a command for every state it meets in the table.
                if (changes != null)
                {
                    _adapter.UpdateCommand = _connection.CreateCommand();
                    if (transaction != null)
                    {
                        _adapter.UpdateCommand.Transaction = transaction;
                    }

                    _adapter.UpdateCommand.CommandText = GetUpdateSql();
                    AddParameters(_adapter.UpdateCommand);
                    // Here the key parameter comes after the column parameters, matching the WHERE
                    // clause at the end of the UPDATE text.
                    GARTARO.Data.CS.Common.AddParameterWithSize(_adapter.UpdateCommand, "major_bank_id", DbType.Int32, int.MaxValue, "major_bank_id");
                }

                if (changes2 != null)
                {
                    _adapter.DeleteCommand = _connection.CreateCommand();
                    if (transaction != null)
                    {
                        _adapter.DeleteCommand.Transaction = transaction;
                    }

                    _adapter.DeleteCommand.CommandText = GetDeleteSql();
                    GARTARO.Data.CS.Common.AddParameterWithSize(_adapter.DeleteCommand, "major_bank_id", DbType.Int32, int.MaxValue, "major_bank_id");
                }

                if (changes3 != null)
                {
                    _adapter.InsertCommand = _connection.CreateCommand();
                    if (transaction != null)
                    {
                        _adapter.InsertCommand.Transaction = transaction;
                    }

                    _adapter.InsertCommand.CommandText = GetInsertSql();
                    GARTARO.Data.CS.Common.AddParameterWithSize(_adapter.InsertCommand, "major_bank_id", DbType.Int32, int.MaxValue, "major_bank_id");
                    AddParameters(_adapter.InsertCommand);
                }

                // One Update call sends every modified, deleted and added MajorBank row, each
                // through the command for its state.
                _adapter.Update(dataSet);
            }
            catch (Exception ex)
            {
                string text = string.Format("Ошибка при изменении записи таблицы {0}: {1}", "MajorBank", ex.Message);
                Log.Error(text, ex);
                throw new Exception(text);
            }
            finally
            {
                // Disposes whichever commands the adapter holds when the method ends, whether the
                // save succeeded or failed.
                _adapter.UpdateCommand?.Dispose();
                _adapter.DeleteCommand?.Dispose();
                _adapter.InsertCommand?.Dispose();
            }
        }

        public void Delete(OBVEVO.Data.MajorBankDS dataSet, IDbTransaction transaction = null)
        {
            try
            {
                using (IDbCommand deleteCommand = _adapter.DeleteCommand = _connection.CreateCommand())
                {
                    if (transaction != null)
                    {
                        _adapter.DeleteCommand.Transaction = transaction;
                    }

                    _adapter.DeleteCommand.CommandText = GetDeleteSql();
                    GARTARO.Data.CS.Common.AddParameterWithSize(_adapter.DeleteCommand, "major_bank_id", DbType.Int32, int.MaxValue, "major_bank_id");
                    // The adapter is called only when at least one row is marked deleted;
                    // otherwise the method ends without a database round trip.
                    if (dataSet.MajorBank.GetChanges(DataRowState.Deleted) != null)
                    {
                        _adapter.Update(dataSet);
                    }
                }
            }
            catch (Exception ex)
            {
                string text = string.Format("Ошибка при удалении записи таблицы {0}: {1}", "MajorBank", ex.Message);
                Log.Error(text, ex);
                throw new Exception(text);
            }
        }

        private string GetDeleteSql()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append("DELETE FROM ");
            stringBuilder.Append("MajorBank ");
            stringBuilder.Append("WHERE ");
            // Rows are deleted by key alone, so the key must still be readable from each deleted
            // row's original values.
            stringBuilder.Append("major_bank_id = @major_bank_id;");
            return stringBuilder.ToString();
        }

        private string GetUpdateSql()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append("UPDATE ");
            stringBuilder.Append("MajorBank");
            stringBuilder.Append(" SET ");
            stringBuilder.Append("fullname = @fullname, ");
            stringBuilder.Append("shortname = @shortname, ");
            stringBuilder.Append("inn = @inn, ");
            stringBuilder.Append("ogrn = @ogrn, ");
            stringBuilder.Append("okpo = @okpo, ");
            stringBuilder.Append("fio = @fio, ");
            stringBuilder.Append("address = @address, ");
            stringBuilder.Append("address_full = @address_full, ");
            stringBuilder.Append("region = @region, ");
            stringBuilder.Append("bik = @bik ");
            stringBuilder.Append("WHERE ");
            // Only major_bank_id identifies the row; every other column is overwritten from the
            // row's current values.
            stringBuilder.Append("(major_bank_id = @major_bank_id)");
            stringBuilder.Append(";");
            return stringBuilder.ToString();
        }

        private string GetInsertSql()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append("INSERT INTO ");
            stringBuilder.Append("MajorBank");
            stringBuilder.Append(" (");
            // The key is written explicitly, so callers must assign major_bank_id before inserting
            // (see CreateNewBank).
            stringBuilder.Append("major_bank_id, ");
            stringBuilder.Append("fullname, ");
            stringBuilder.Append("shortname, ");
            stringBuilder.Append("inn, ");
            stringBuilder.Append("ogrn, ");
            stringBuilder.Append("okpo, ");
            stringBuilder.Append("fio, ");
            stringBuilder.Append("address, ");
            stringBuilder.Append("address_full, ");
            stringBuilder.Append("region, ");
            stringBuilder.Append("bik");
            stringBuilder.Append(")");
            stringBuilder.Append(" VALUES ");
            stringBuilder.Append("(");
            stringBuilder.Append("@major_bank_id, ");
            stringBuilder.Append("@fullname, ");
            stringBuilder.Append("@shortname, ");
            stringBuilder.Append("@inn, ");
            stringBuilder.Append("@ogrn, ");
            stringBuilder.Append("@okpo, ");
            stringBuilder.Append("@fio, ");
            stringBuilder.Append("@address, ");
            stringBuilder.Append("@address_full, ");
            stringBuilder.Append("@region, ");
            stringBuilder.Append("@bik");
            stringBuilder.Append(");");
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Each name is both the SQL placeholder and the source column the adapter reads from the
        /// row; the key parameter is left out because each caller adds it in the position its
        /// statement needs.
        /// </summary>
        private void AddParameters(IDbCommand command)
        {
            GARTARO.Data.CS.Common.AddParameterWithSize(command, "fullname", DbType.String, 0, "fullname");
            GARTARO.Data.CS.Common.AddParameterWithSize(command, "shortname", DbType.String, 255, "shortname");
            GARTARO.Data.CS.Common.AddParameterWithSize(command, "inn", DbType.String, 12, "inn");
            GARTARO.Data.CS.Common.AddParameterWithSize(command, "ogrn", DbType.String, 20, "ogrn");
            GARTARO.Data.CS.Common.AddParameterWithSize(command, "okpo", DbType.String, 50, "okpo");
            GARTARO.Data.CS.Common.AddParameterWithSize(command, "fio", DbType.String, 255, "fio");
            GARTARO.Data.CS.Common.AddParameterWithSize(command, "address", DbType.String, 255, "address");
            GARTARO.Data.CS.Common.AddParameterWithSize(command, "address_full", DbType.String, 0, "address_full");
            GARTARO.Data.CS.Common.AddParameterWithSize(command, "region", DbType.String, 255, "region");
            GARTARO.Data.CS.Common.AddParameterWithSize(command, "bik", DbType.String, 9, "bik");
        }
    }
}
