/*
 * Reads and writes the claim link table through a fresh ClaimTableAdapter on the shared connection
 * for each call. Every write method follows one pattern: with no transaction passed it begins its
 * own ReadCommitted transaction and commits or rolls it back itself; with one passed it joins it
 * and leaves commit and rollback to the caller. Failures are rethrown as DataAccessException
 * wrapping the original, and only LoadClaims also logs.
 */
using System;
using System.Runtime.InteropServices;
using log4net;
using System.Data;
using App.CreditorClaims;
using App.Resources;
using DataSync;

namespace App.Data4
{
    [ComVisible(true)]
    public class ClaimRepository
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(ClaimRepository));

        public ClaimRepository()
        {
        }
        public static ReferenceDataSet LoadClaims(Guid RIGuid, System.Data.IDbTransaction ts = null)
        {
            ClaimTableAdapter adapter = new ClaimTableAdapter(DbConnectionManager.Connection);
            try
            {
                ReferenceDataSet ds = new ReferenceDataSet();
                // The public SelectCommand field is assigned to the data adapter before use,
                // because Fill runs the data adapter's own SelectCommand.
                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                if ((ts != null))
                {
                    // Attached only when given; with no transaction the query runs outside any.
                    adapter.DataAdapter.SelectCommand.Transaction = ts;
                }
                DbAdapterHelper.AddParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RIGuid, System.Data.DbType.Guid);
                // With no matching rows ds is returned empty rather than null.
                adapter.DataAdapter.Fill(ds);
                return ds;
            }
            catch (Exception ex)
            {
                // Records the error in the Visual Basic runtime before wrapping; the original
                // exception stays as the inner exception.
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Exception exp = ex;
                _log.Error(StringTable.aUb(), exp);
                throw new DataAccessException(StringTable.aUb(), exp);
            }
        }

        public static void AddClaimLink(Guid userID, Guid packetRIGuid, IDbTransaction ts = null)
        {
            ClaimTableAdapter adapter = new ClaimTableAdapter(DbConnectionManager.Connection);
            try
            {
                if ((ts == null))
                {
                    // Own transaction only when the caller gave none; only then is it committed or
                    // rolled back here.
                    adapter.Transaction = adapter.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = ts;
                }
                // Runs the public insert command once with the two values below; no DataRow is
                // involved.
                adapter.DataAdapter.InsertCommand = adapter.InsertCommand;
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddParameter(adapter.DataAdapter.InsertCommand, StringTable.aFO(), userID, System.Data.DbType.Guid);
                DbAdapterHelper.AddParameter(adapter.DataAdapter.InsertCommand, StringTable.aeK(), packetRIGuid, System.Data.DbType.Guid);
                adapter.DataAdapter.InsertCommand.ExecuteNonQuery();
                if ((ts == null))
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Exception exp = ex;
                if ((ts == null))
                {
                    // The null-conditional skips rollback when no transaction was assigned, e.g.
                    // when BeginTransaction itself threw.
                    adapter.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.aUC(), exp);
            }
        }

        public static void DeleteClaims(ReferenceDataSet piRI, IDbTransaction ts = null)
        {
            ClaimTableAdapter adapter = new ClaimTableAdapter(DbConnectionManager.Connection);
            try
            {
                if ((ts == null))
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = ts;
                }
                // Only the delete command is given the transaction, since only deleted rows are
                // sent.
                adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;

                // GetChanges returns null when no row is in that state, so an empty change set
                // sends nothing yet the own transaction is still committed.
                if ((piRI.A.GetChanges(DataRowState.Deleted) != null))
                {
                    // GetChanges returns a copy, so rows in piRI keep their Deleted state after
                    // this call.
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, piRI.A.GetChanges(DataRowState.Deleted));
                }
                if ((ts == null))
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Exception exp = ex;
                if ((ts == null))
                {
                    adapter.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.aUc(), exp);
            }
        }

        public static void SaveClaims(ReferenceDataSet piRI, IDbTransaction ts = null)
        {
            ClaimTableAdapter adapter = new ClaimTableAdapter(DbConnectionManager.Connection);
            try
            {
                if ((ts == null))
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = ts;
                }
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;

                // Added rows go first and deleted rows second, all in one transaction; Modified
                // rows are not sent by this method.
                if ((piRI.A.GetChanges(DataRowState.Added) != null))
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, piRI.A.GetChanges(DataRowState.Added));
                }
                if ((piRI.A.GetChanges(DataRowState.Deleted) != null))
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, piRI.A.GetChanges(DataRowState.Deleted));
                }
                if ((ts == null))
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Exception exp = ex;
                if ((ts == null))
                {
                    adapter.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.aaa(), exp);
            }
        }
    }
}
