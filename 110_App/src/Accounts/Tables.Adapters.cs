/*
 * Reads and writes the court sync rows for one machine over a caller-owned connection, building
 * every SQL text from StringTable fragments. CountRows and Delete bind SyncId to filter by
 * machine, and Delete fills a dsCourt with the selected rows. Insert and Update push changed rows
 * of a dsCourt back through a data adapter inside a transaction. Every failure is rethrown as
 * DataMappingException carrying the original exception.
 */
using System;
using System.Data;
using App.DocumentScanning;
using App.Resources;

namespace Accounts
{
    /// <summary>
    /// The connection is never opened or closed here, so its state is left to the caller.
    /// </summary>
    internal class CourtDataAccess
    {
        private readonly IDbConnection conn;
        /// <summary>
        /// A public static field, so CountRows, Delete and new rows built elsewhere all use this
        /// one machine id.
        /// </summary>
        public static Guid SyncId = Guid.Parse("51c8bc32-5dde-46d2-a814-f23e9c5b2f57");
        public CourtDataAccess(IDbConnection conn)
        {
            this.conn = conn;
        }

        /// <summary>
        /// Returns the scalar from the counting query as a long, for example 42 stays 42.
        /// </summary>
        public long CountRows()
        {
            var sql = new System.Text.StringBuilder();
            sql.Append(StringTable.cEV());
            sql.Append(StringTable.cEv());
            try
            {
                using (var command = conn.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    DatabaseHelpers.AddParameter(command, StringTable.wo(), SyncId);
                    var res = command.ExecuteScalar();
                    // A missing or null scalar counts as 0 rather than throwing.
                    if (DatabaseHelpers.IsNull(res))
                        return 0;
                    return Convert.ToInt64(res);
                }
            }
            catch (Exception Exc)
            {
                throw new DataMappingException(@"Произошла ошибка при загрузке состояния машины: ", Exc);
            }
        }

        /// <summary>
        /// The dataset passed in is filled in place and also returned. Rows already in it are kept
        /// unless the fill merges them.
        /// </summary>
        public dsCourt Delete(dsCourt ds)
        {
            try
            {
                using (var command = conn.CreateCommand())
                {
                    // Shares its closing fragment and its SyncId parameter with CountRows, so both
                    // queries filter the same way.
                    command.CommandText = GetVoidedDataSQL();
                    DatabaseHelpers.AddParameter(command, StringTable.wo(), SyncId);
                    DatabaseHelpers.FillDataSet(command, StringTable.BdL(), ds);
                    return ds;
                }
            }
            catch (Exception Exc)
            {
                throw new DataMappingException(@"Произошла ошибка при загрузке данных ""voided_info"": ", Exc);
            }
        }

        /// <summary>
        /// Writes the Added rows of the mapped table with one INSERT command and a fresh
        /// ReadCommitted transaction; rows in any other state are skipped by the adapter.
        /// </summary>
        public dsCourt Insert(dsCourt ds)
        {
            var sql = new System.Text.StringBuilder();
            sql.Append(StringTable.cEX());
            sql.Append(StringTable.cEx());
            sql.Append(StringTable.cEY());
            sql.Append(StringTable.cEy());
            sql.Append(StringTable.aqR());
            sql.Append(StringTable.bFy());
            sql.Append(StringTable.cEZ());
            sql.Append(StringTable.cEz());
            sql.Append(StringTable.ceA());
            sql.Append(StringTable.Cps());
            sql.Append(StringTable.aB());


            // Declared outside the try so the catch block can roll it back; it stays null if
            // CreateCommand throws first.
            IDbTransaction transaction = null;
            try
            {
                using (var command = conn.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    // Commands on a connection that has an open local transaction must carry it,
                    // so it is attached before any parameter or adapter work.
                    transaction = conn.BeginTransaction(IsolationLevel.ReadCommitted);
                    command.Transaction = transaction;
                    DatabaseHelpers.AddSizedParameter(command, StringTable.wK(), DbType.Guid, 0, StringTable.cea());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.wo(), DbType.Guid, 0, StringTable.LocalText707());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.acx(), DbType.String, 0, StringTable.Ks());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.acy(), DbType.String, 0, StringTable.LocalText702());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CFp(), DbType.String, 0, StringTable.ach());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.cbE(), DbType.String, 0, StringTable.acI());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CFR(), DbType.String, 0, StringTable.aci());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CFr(), DbType.String, 0, StringTable.acJ());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CXT(), DbType.Int64, 0, StringTable.CYj());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.aMX(), DbType.Guid, 0, StringTable.ceB());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.aDM(), DbType.String, 0, StringTable.LocalText703());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CUC(), DbType.String, 0, StringTable.ain());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.ceb(), DbType.String, 255, StringTable.ceC());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.Cps(), DbType.String, 0, StringTable.aqR());
                    // The source table name is mapped to the same dataset table that Delete fills,
                    // so datasets loaded there line up here.
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(conn);
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.BdL());
                    adapter.InsertCommand = command;
                    // Runs the command once for each qualifying row; the first failing row throws
                    // and the whole batch is rolled back.
                    adapter.Update(ds);
                    transaction.Commit();
                    return ds;
                }
            }
            catch (Exception Exc)
            {
                // Rollback only if the transaction was begun, then the error is wrapped and
                // rethrown.
                if (transaction != null)
                    transaction.Rollback();
                throw new DataMappingException(@"Произошла ошибка при добавлении данных voided_info:", Exc);
            }
        }

        /// <summary>
        /// Same pattern as Insert, but with UpdateCommand, so only Modified rows are sent. It binds
        /// fewer field parameters and ends with a Guid parameter under a different name.
        /// </summary>
        public dsCourt Update(dsCourt ds)
        {
            var sql = new System.Text.StringBuilder();
            sql.Append(StringTable.ceD());
            sql.Append(StringTable.ced());
            sql.Append(StringTable.ceE());

            IDbTransaction transaction = null;
            try
            {
                using (var command = conn.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    transaction = conn.BeginTransaction(IsolationLevel.ReadCommitted);
                    command.Transaction = transaction;
                    DatabaseHelpers.AddSizedParameter(command, StringTable.acx(), DbType.String, 0, StringTable.Ks());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.acy(), DbType.String, 0, StringTable.LocalText702());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CFp(), DbType.String, 0, StringTable.ach());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.cbE(), DbType.String, 0, StringTable.acI());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CFR(), DbType.String, 0, StringTable.aci());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CFr(), DbType.String, 0, StringTable.acJ());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CXT(), DbType.Int64, 0, StringTable.CYj());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.ceb(), DbType.String, 255, StringTable.ceC());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.cee(), DbType.Guid, 0, StringTable.cea());
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(conn);
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.BdL());
                    adapter.UpdateCommand = command;
                    adapter.Update(ds);
                    transaction.Commit();
                    return ds;
                }
            }
            catch (Exception Exc)
            {
                if (transaction != null)
                    transaction.Rollback();
                throw new DataMappingException("Произошла ошибка при обновлении данных voided_info:", Exc);
            }
        }
        /// <summary>
        /// The select text used by Delete.
        /// </summary>
        private string GetVoidedDataSQL()
        {
            System.Text.StringBuilder sql = new System.Text.StringBuilder();
            sql.Append(StringTable.cef());
            sql.Append(StringTable.cEv());
            return sql.ToString();
        }
    }
}
