/*
 * Reads and writes manager report rows through a VotingDataAdapter on the shared
 * DbConnectionManager.Connection and fills ManagerReportDataSet instances. The static readers fill
 * a new data set on each call, and each one puts a different prepared command from the adapter
 * into the select slot. The instance writers open a ReadCommitted transaction on the adapter's
 * connection and attach it to the command they run. They commit on success, and on failure they
 * roll back before throwing. Every method except HasAnyReports reports failure as a
 * DataAccessException that carries the original exception.
 */
using System;
using System.Data;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using log4net;

namespace DataSync
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ManagerReportDataAccess
	{
		private static ILog log = AmaCore.LogFactory.A();

		public static ManagerReportDataSet GetManagerReports(Guid managerId)
		{
			// Logs a warning naming this class on every call, before any database work.
			log.WarnFormat(StringTable.ue(), typeof(ManagerReportDataAccess).Name);
			try
			{
				VotingDataAdapter worker = new VotingDataAdapter(ref DbConnectionManager.Connection);
				ManagerReportDataSet reports = new ManagerReportDataSet();
				worker.DataAdapter.SelectCommand = ((AdapterBase)worker).SelectCommand;
				// The manager id is converted with RecordHelper.ToDbValue and bound as a parameter
				// of the select command.
				DbAdapterHelper.AddValueParameter(worker.DataAdapter.SelectCommand, StringTable.aqX(), RecordHelper.ToDbValue(managerId));
				worker.DataAdapter.Fill(reports);
				return reports;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.aqx(), ex);
			}
		}

		public static bool HasAnyReports()
		{
			bool result;
			try
			{
				VotingDataAdapter worker = new VotingDataAdapter(ref DbConnectionManager.Connection);
				ManagerReportDataSet reports = new ManagerReportDataSet();
				worker.DataAdapter.SelectCommand = worker.SelectCommand;
				worker.DataAdapter.Fill(reports);
				result = reports.A.D > 0;
			}
			catch (Exception)
			{
				// Any exception, including a failed connection, yields false here instead of a
				// DataAccessException.
				result = false;
			}
			return result;
		}

		public static ManagerReportDataSet GetAllReports()
		{
			try
			{
				VotingDataAdapter worker = new VotingDataAdapter(ref DbConnectionManager.Connection);
				ManagerReportDataSet reports = new ManagerReportDataSet();
				// SecondaryCommand is used as the select, and no parameters are added.
				worker.DataAdapter.SelectCommand = worker.SecondaryCommand;
				worker.DataAdapter.Fill(reports);
				return reports;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.aqx(), ex);
			}
		}

		public void UpdateReports(ManagerReportDataSet reports)
		{
			VotingDataAdapter worker = null;
			try
			{
				worker = new VotingDataAdapter(ref DbConnectionManager.Connection);
				worker.Transaction = worker.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				worker.DataAdapter.UpdateCommand.Transaction = worker.Transaction;
				// Only modified rows are sent. GetChanges returns null when there are none, and
				// the transaction is still committed with no work done.
				DataSet changes = reports.GetChanges(DataRowState.Modified);
				if (changes != null)
				{
					worker.DataAdapter.Update(changes);
				}
				worker.Transaction.Commit();
			}
			catch (Exception ex)
			{
				if (worker != null)
				{
					worker.Transaction.Rollback();
				}
				throw new DataAccessException(StringTable.aqY(), ex);
			}
		}

		#region DELETE
		public void DeleteReport(Guid id)
		{
			VotingDataAdapter worker = null;
			try
			{
				worker = new VotingDataAdapter(ref DbConnectionManager.Connection);
				worker.Transaction = worker.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				worker.DeleteCommand.Transaction = worker.Transaction;
				// The id is bound on the adapter's DeleteCommand, which is executed directly
				// rather than through DataAdapter.Update.
				DbAdapterHelper.AddValueParameter(worker.DeleteCommand, StringTable.aqX(), RecordHelper.ToDbValue(id));
				worker.DeleteCommand.ExecuteNonQuery();
				worker.Transaction.Commit();
			}
			catch (Exception ex)
			{
				if (worker != null)
				{
					worker.Transaction.Rollback();
				}
				throw new DataAccessException(StringTable.aqy(), ex);
			}
		}
		#endregion

		public void InsertReports(ManagerReportDataSet reports, IDbConnection Server = null)
		{
			VotingDataAdapter worker = null;
			// A null Server falls back to the shared connection, so the adapter always receives a
			// connection reference.
			if (Server == null)
			{
				Server = DbConnectionManager.Connection;
			}
			try
			{
				worker = new VotingDataAdapter(ref Server);
				worker.Transaction = worker.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				worker.DataAdapter.InsertCommand.Transaction = worker.Transaction;
				// Only rows in the Added state of reports.A go to DbAdapterHelper.UpdateTable;
				// modified or deleted rows are not written by this method.
				ManagerReportDataSet.ManagerReportDataTable addedReports = (ManagerReportDataSet.ManagerReportDataTable)reports.A.GetChanges(DataRowState.Added);
				DbAdapterHelper.UpdateTable(worker.DataAdapter, addedReports);
				worker.Transaction.Commit();
			}
			catch (Exception ex)
			{
				if (worker != null)
				{
					worker.Transaction.Rollback();
				}
				throw new DataAccessException(StringTable.aqZ(), ex);
			}
		}
	}
}
