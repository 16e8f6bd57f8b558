/*
 * Static persistence for CreditorClaim rows and their related data, all built on
 * SentMessageRepository. Every method takes an optional connection and transaction. It uses the
 * connection if given, otherwise the transaction's connection, and otherwise opens one from
 * configuration, disposing only a connection it opened itself. SaveRecord and DeleteRecord run
 * their two repository calls in one ReadCommitted transaction when the caller passes none,
 * committing or rolling back themselves. When a transaction is passed in, committing is left to
 * the caller.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using GARTARO.Domain;
using GARTARO.DBHelpers;
using System.Data.SqlClient;
using log4net;
using Npgsql;
using App.Resources;

namespace App.Messages
{
    public static class RecordStore
    {
        public static void SaveRecord(
            CreditorClaim claim,
            IDbConnection connection = null,
            IDbTransaction transaction = null)
        {
            // A null claim is rejected before any connection is opened.
            if (claim == null) 
                throw new ArgumentNullException(StringTable.localization41);

            IDbConnection dbconn = null;
            IDbTransaction currentTransaction = null;
            try
            {
                dbconn = GetAndValidateConnection(ref connection, transaction);
                SentMessageRepository dbExecutor = new SentMessageRepository(dbconn);

                // The existence check runs before this method starts its own transaction, under the
                // caller's transaction if one was given, so it sees that transaction's rows too.
                var isRecordMissing = !dbExecutor.Exists(claim.Id, transaction);
                // Both writes of a branch share one transaction, so a failure in the second one
                // undoes the first.
                currentTransaction = transaction ?? dbconn.BeginTransaction(IsolationLevel.ReadCommitted);

                if (isRecordMissing)
                {
                    // A new claim needs both its main row and its demand row.
                    dbExecutor.Insert(claim, currentTransaction);
                    dbExecutor.InsertDemand(claim, currentTransaction);
                }
                else
                {
                    dbExecutor.Update(claim, claim.Id, currentTransaction);
                    dbExecutor.UpdateDates(claim, currentTransaction);
                }

                // A caller's transaction is never committed here.
                if (transaction == null) 
                    currentTransaction.Commit();
            }
            catch
            {
                // Rolls back only a transaction started here; a bare throw rethrows the original
                // exception with its stack.
                if (currentTransaction != null && transaction == null) 
                    currentTransaction.Rollback();
                throw;
            }
            finally
            {
                // Because GetAndValidateConnection takes connection by ref, a connection borrowed
                // from the caller's transaction is stored in connection and is not disposed.
                if (connection == null && dbconn != null) 
                    dbconn.Dispose();
            }
        }

        public static CreditorClaim LoadRecord(Guid id,
            IDbConnection connection = null,
            IDbTransaction transaction = null)
        {
            IDbConnection dbconn = null;
            try
            {
                dbconn = GetAndValidateConnection(ref connection, transaction);
                SentMessageRepository dbExecutor = new SentMessageRepository(dbconn);

                // The result is fetched before the finally block disposes a connection opened
                // here.
                return dbExecutor.GetById(id, transaction);
            }
            finally
            {
                if (connection == null && dbconn != null)
                    dbconn.Dispose();
            }
        }

        public static IEnumerable<ReviewRecord> LoadRecordDetails(Guid id,
            IDbConnection connection = null,
            IDbTransaction transaction = null)
        {
            IDbConnection dbconn = null;
            try
            {
                dbconn = GetAndValidateConnection(ref connection, transaction);
                var dbExecutor = new SentMessageRepository(dbconn);

                return dbExecutor.GetItems(id, transaction);
            }
            catch (Exception ex)
            {
                // Any failure is rethrown as a new Exception with a table message, keeping the
                // original as InnerException.
                throw new Exception(
                    StringTable.localization42,
                    ex);
            }
            finally
            {
                if (connection == null && dbconn != null)
                    dbconn.Dispose();
            }
        }
        public static void DeleteRecord(Guid id, 
            IDbConnection connection = null, 
            IDbTransaction transaction = null)
        {
            IDbConnection dbconn = null;
            IDbTransaction currentTransaction = null;
            try
            {
                dbconn = GetAndValidateConnection(ref connection, transaction);
                SentMessageRepository dbExecutor = new SentMessageRepository(dbconn);

                // Delete and DeleteByItemId share one transaction, so a failure in the second
                // undoes the first when this method owns the transaction.
                currentTransaction = transaction ?? dbconn.BeginTransaction(IsolationLevel.ReadCommitted);
                dbExecutor.Delete(id, currentTransaction);
                dbExecutor.DeleteByItemId(id, currentTransaction);

                if (transaction == null)
                    currentTransaction.Commit();
            }
            catch
            {
                if (currentTransaction != null && transaction == null)
                    currentTransaction.Rollback();
                throw;
            }
            finally
            {
                if (connection == null && dbconn != null) dbconn.Dispose();
            }
        }

        public static RecordReference LoadRecordReference(Guid id, 
            IDbConnection connection = null, 
            IDbTransaction transaction = null)
        {
            IDbConnection dbconn = null;
            try
            {
                dbconn = GetAndValidateConnection(ref connection, transaction);
                SentMessageRepository dbExecutor = new SentMessageRepository(dbconn);

                return dbExecutor.GetDataSet(id, transaction);
            }
            finally
            {
                if (connection == null && dbconn != null) dbconn.Dispose();
            }
        }

        public static void SaveRecordReference(RecordReference reference, 
            IDbConnection connection = null, 
            IDbTransaction transaction = null)
        {
            IDbConnection dbconn = null;
            try
            {
                dbconn = GetAndValidateConnection(ref connection, transaction);
                SentMessageRepository dbExecutor = new SentMessageRepository(dbconn);

                // Unlike SaveRecord, no transaction is started. The insert runs under the caller's
                // transaction, or with none if that is null.
                dbExecutor.InsertAdded(reference, transaction);
            }
            finally
            {
                if (connection == null && dbconn != null) dbconn.Dispose();
            }
        }



        /// <summary>
        /// The ref parameter lets callers see a connection taken from the transaction, so their
        /// finally blocks treat it as caller-owned.
        /// </summary>
        private static IDbConnection GetAndValidateConnection(ref IDbConnection connection, IDbTransaction transaction)
        {
            IDbConnection dbconn = null;

            if (connection == null 
                && transaction != null 
                && transaction.Connection != null
                ) 
                connection = transaction.Connection;

            // A supplied connection must already be Open; otherwise an InvalidOperationException
            // is thrown and nothing is opened in its place.
            if (connection != null 
                && connection.State != ConnectionState.Open
                ) 
                throw new InvalidOperationException(
                    StringTable.localization43);

            if (connection != null)
                dbconn = connection;
            else
                dbconn = DbConnectionUtils.GetAndOpenConnectionByConfig();

            return dbconn;
        }
    }
}
