/*
 * Writes analysis results for one process, identified by a Guid, with a single update command on
 * the shared connection. Each of the three Save overloads either joins the transaction the caller
 * passes or opens its own ReadCommitted transaction. It commits or rolls back only a transaction
 * it opened itself. On any failure it logs the error and rethrows it wrapped in
 * DataAccessException. The overloads differ only in the SQL and parameters: two text fields plus
 * the whole model as JSON, the model JSON alone, or one plain text value.
 */
using App.Data4;
using App.Resources;
using DataSync;
using OBVEVO.Domain.FA;
using System;
using System.Data;

namespace App.Mail.Tracking
{
	public class InfoSaver
	{
        /// <summary>
        /// One logger shared by all three overloads for their error reports.
        /// </summary>
        public static log4net.ILog log = global::log4net.LogManager.GetLogger(typeof(global::App.Mail.Tracking.InfoSaver));

        /// <summary>
        /// Stores InventoryProperty and PropertyValuation as separate parameters and also
        /// serializes the whole model, including those two fields again, into the JSON parameter.
        /// </summary>
        public static void Save(Guid processGuild, InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel model, IDbTransaction externalTransaction = null)
        {

            using (IDbCommand cmd = global::App.Data4.DbConnectionManager.Connection.CreateCommand())
            {
                try
                {
                    // With no external transaction the method owns the one it begins here. A
                    // caller's transaction is left open so the caller decides when to commit.
                    if (externalTransaction == null)
                    {
                        cmd.Transaction = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                    }
                    else
                    {
                        cmd.Transaction = externalTransaction;
                    }
                    cmd.CommandText = StringTable.UpdateAnalysisSql();
                    DbAdapterHelper.AddParameter(cmd, StringTable.InventoryPropertyParam(), model.InventoryProperty, System.Data.DbType.String);
                    DbAdapterHelper.AddParameter(cmd, StringTable.PropertyValuationParam(), model.PropertyValuation, System.Data.DbType.String);
                    DbAdapterHelper.AddParameter(cmd, StringTable.JsonDataParam(), Newtonsoft.Json.JsonConvert.SerializeObject(model), System.Data.DbType.String);
                    // The process Guid is bound as a typed Guid parameter after the data
                    // parameters. The SQL text decides how it is used.
                    DbAdapterHelper.AddParameter(cmd, StringTable.LocalText649(), processGuild, System.Data.DbType.Guid);
                    cmd.ExecuteNonQuery();
                    // Commits only a transaction opened above. Under an external transaction the
                    // update stays pending until the caller commits.
                    if (externalTransaction == null)
                    {
                        cmd.Transaction.Commit();
                    }
                    return;

                }
                catch (Exception exp_)
                {
                    if (externalTransaction == null)
                    {
                        // If BeginTransaction itself threw, cmd.Transaction was never assigned.
                        // The null-conditional call then skips the rollback, so the original
                        // exception is not replaced by a NullReferenceException.
                        cmd.Transaction?.Rollback();
                    }
                    log.Error(StringTable.AnalysisSaveError(), exp_);
                    // The wrapped exception carries the original as its inner exception. With an
                    // external transaction nothing is rolled back here, so the caller must roll
                    // back.
                    throw new DataAccessException(StringTable.AnalysisSaveError(), exp_);
                }
            }
        }
        /// <summary>
        /// Same transaction handling as the first overload, but only the serialized model JSON and
        /// the process Guid are bound.
        /// </summary>
        public static void Save(Guid processGuild, InfoAboutFADebtorPhysicalModel model, IDbTransaction externalTransaction = null)
        {
            using (IDbCommand cmd = global::App.Data4.DbConnectionManager.Connection.CreateCommand())
            {
                try
                {
                    if (externalTransaction == null)
                    {
                        cmd.Transaction = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                    }
                    else
                    {
                        cmd.Transaction = externalTransaction;
                    }
                    cmd.CommandText = StringTable.UpdatePhysicalSql();
                    DbAdapterHelper.AddParameter(cmd, StringTable.JsonDataParam(), Newtonsoft.Json.JsonConvert.SerializeObject(model), System.Data.DbType.String);
                    DbAdapterHelper.AddParameter(cmd, StringTable.LocalText649(), processGuild, System.Data.DbType.Guid);
                    cmd.ExecuteNonQuery();
                    if (externalTransaction == null)
                    {
                        cmd.Transaction.Commit();
                    }
                    return;

                }
                catch (Exception exp_)
                {
                    if (externalTransaction == null)
                    {
                        cmd.Transaction?.Rollback();
                    }
                    log.Error(StringTable.PhysicalSaveError(), exp_);
                    throw new DataAccessException(StringTable.PhysicalSaveError(), exp_);
                }
            }
        }

        /// <summary>
        /// Same transaction handling as the other overloads, storing a single plain text value for
        /// the process.
        /// </summary>
        public static void Save(Guid processGuild, string text, IDbTransaction externalTransaction = null)
        {

            using (IDbCommand cmd = global::App.Data4.DbConnectionManager.Connection.CreateCommand())
            {
                try
                {
                    if (externalTransaction == null)
                    {
                        cmd.Transaction = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                    }
                    else
                    {
                        cmd.Transaction = externalTransaction;
                    }
                    cmd.CommandText = StringTable.UpdateTextSql();
                    DbAdapterHelper.AddParameter(cmd, StringTable.TextParam(), text, System.Data.DbType.String);
                    DbAdapterHelper.AddParameter(cmd, StringTable.LocalText649(), processGuild, System.Data.DbType.Guid);
                    cmd.ExecuteNonQuery();
                    if (externalTransaction == null)
                    {
                        cmd.Transaction.Commit();
                    }
                    return;

                }
                catch (Exception exp_)
                {
                    if (externalTransaction == null)
                    {
                        cmd.Transaction?.Rollback();
                    }
                    log.Error(StringTable.TextSaveError(), exp_);
                    throw new DataAccessException(StringTable.TextSaveError(), exp_);
                }
            }
        }
    }
}
