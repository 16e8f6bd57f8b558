/*
 * Static data-access routines read and write one table's rows over the shared
 * DbConnectionManager.Connection. Each call builds its own adapter, and no state is kept between
 * calls. Writes open a ReadCommitted transaction, enlist the command they need, run it through the
 * DataAdapter or ExecuteNonQuery, then commit; on failure they roll back and rethrow as
 * DataAccessException. SaveChanges can instead join a transaction the caller passes in. CreateRow
 * stamps the Guid that the two insert methods hand back. Reads and the scalar helpers run without
 * a transaction, and the scalar helpers fall back to a default when the result cannot be
 * converted.
 */
using System;
using System.Collections;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using AmaCore;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace AppointmentSync
{
	[ComVisible(true)]
	public class RecordRepository2
	{
		private static readonly ILog Logger = LogFactory.A();

		/// <summary>
		/// Used only by TransferRecord for debug tracing; Logger above is used only for the warning
		/// in SelectByIds.
		/// </summary>
		protected static readonly ILog Log = LogManager.GetLogger(typeof(RecordRepository2));

		public RecordRepository2()
		{
		}

		/// <summary>
		/// Inserts the pending added rows of changeSet.A in one transaction and returns the Guid
		/// held in A of the first of them, which CreateRow set. With several added rows, all are
		/// sent but only the first row's key comes back.
		/// </summary>
		public static Guid InsertChanges(ChangeSet changeSet)
		{
			MailRegistryTableAdapter adapter = null;
			Guid result;
			try
			{
				adapter = new MailRegistryTableAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				// Taken before Update because Update accepts changes on the rows it sends, after
				// which nothing is marked Added any more; GetChanges returns a copy, so this
				// snapshot keeps the new row and its key.
				DataTable addedRows = changeSet.A.GetChanges(DataRowState.Added);
				adapter.DataAdapter.Update(changeSet);
				// With no added rows GetChanges returns null and this line throws, so the insert
				// is rolled back and a DataAccessException is raised.
				ChangeSet.ChangeRow row = (ChangeSet.ChangeRow)addedRows.Rows[0];
				adapter.Transaction.Commit();
				result = row.A;
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				// Rolling back undoes every row already sent, so either all added rows persist or
				// none do; the original exception travels as the inner exception.
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aBL(), ex);
			}
			return result;
		}

		/// <summary>
		/// Same contract as InsertChanges, but it puts the adapter's SelectCommand in the insert
		/// slot and sends only a copy of the added rows through DbAdapterHelper.UpdateTable.
		/// </summary>
		public static Guid InsertChangesWithCommand(ChangeSet changeSet)
		{
			MailRegistryTableAdapter adapter = null;
			Guid result;
			try
			{
				adapter = new MailRegistryTableAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.InsertCommand = adapter.SelectCommand;
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.UpdateTable(adapter.DataAdapter, changeSet.A.GetChanges(DataRowState.Added));
				// UpdateTable worked on the copy GetChanges returned, so the rows of changeSet.A
				// are still marked Added; that is why this second GetChanges still finds the row,
				// and why the caller's set still shows the insert as pending afterwards.
				ChangeSet.ChangeRow row = (ChangeSet.ChangeRow)changeSet.A.GetChanges(DataRowState.Added).Rows[0];
				adapter.Transaction.Commit();
				result = row.A;
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aBL(), ex);
			}
			return result;
		}

		/// <summary>
		/// Gets a row from changeSet.A.M() and stores a fresh Guid in its A, the value the insert
		/// methods later return as the new key.
		/// </summary>
		public static ChangeSet.ChangeRow CreateRow(ChangeSet changeSet)
		{
			ChangeSet.ChangeRow row = changeSet.A.M();
			row.A = Guid.NewGuid();
			return row;
		}

		/// <summary>
		/// Loads the rows matching both ownerId and recordId into a new ChangeSet, with no
		/// transaction; any failure surfaces as DataAccessException.
		/// </summary>
		public static ChangeSet SelectByIds(Guid ownerId, Guid recordId)
		{
			// Logs a warning naming this class on every call.
			Logger.WarnFormat(StringTable.ue(), typeof(RecordRepository2).Name);
			ChangeSet result;
			try
			{
				MailRegistryTableAdapter adapter = new MailRegistryTableAdapter(ref DbConnectionManager.Connection);
				ChangeSet changeSet = new ChangeSet();
				adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ownerId)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.WX(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(recordId)));
				adapter.DataAdapter.Fill(changeSet);
				result = changeSet;
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				throw new DataAccessException(StringTable.aBl(), ex);
			}
			return result;
		}

		/// <summary>
		/// Fetches an owner's rows, optionally narrowed by filter text the caller builds, which is
		/// appended as-is to the command text. The owner parameter is always bound first. The
		/// caller's parameters are added only when filter is non-empty, so with an empty or null
		/// filter the list is ignored and may be null.
		/// </summary>
		public static ChangeSet SelectWithFilter(Guid ownerId, string filter, ArrayList parameters)
		{
			MailRegistryTableAdapter adapter;
			ChangeSet result;
			IEnumerator enumerator = null;
			try
			{
				adapter = new MailRegistryTableAdapter(ref DbConnectionManager.Connection);
				ChangeSet changeSet = new ChangeSet();
				adapter.DataAdapter.SelectCommand = adapter.UpdateCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ownerId)));
				// Operators.CompareString treats null as an empty string, so a null filter skips
				// this block just as "" does.
				if (Operators.CompareString(filter, string.Empty, TextCompare: false) != 0)
				{
					try
					{
						enumerator = parameters.GetEnumerator();
						while (enumerator.MoveNext())
						{
							// Each entry must implement IDbDataParameter; any other item throws
							// InvalidCastException, which ends as DataAccessException.
							IDbDataParameter current = (IDbDataParameter)enumerator.Current;
							adapter.DataAdapter.SelectCommand.Parameters.Add(current);
						}
					}
					finally
					{
						(enumerator as IDisposable)?.Dispose();
					}
					// The replacement runs over the whole filter text, including any parameter
					// names written in it.
					filter = filter.Replace(StringTable.uN(), StringTable.un());
					IDbCommand selectCommand = adapter.DataAdapter.SelectCommand;

					// Appended with no separator, so the filter must start with whatever joins it
					// to the existing command text.
					selectCommand.CommandText = string.Concat(selectCommand.CommandText, filter);
				}
				adapter.DataAdapter.Fill(changeSet);
				result = changeSet;
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				throw new DataAccessException(StringTable.aBM(), ex);
			}
			return result;
		}

		/// <summary>
		/// Returns one more than the scalar the adapter's DeleteCommand yields for ownerId: 41
		/// gives 42, and DBNull gives 1. A null result converts to 0 and also gives 1. An
		/// unconvertible value, or long.MaxValue, whose checked increment overflows, gives 1
		/// through the inner catch.
		/// </summary>
		public static long GetNextSequence(Guid ownerId)
		{
			MailRegistryTableAdapter adapter = new MailRegistryTableAdapter(ref DbConnectionManager.Connection);
			try
			{
				DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ownerId)));
				// The query runs outside the inner try, so a failing query is not turned into 1
				// but raises DataAccessException.
				object obj = RuntimeHelpers.GetObjectValue(adapter.DeleteCommand.ExecuteScalar());
				try
				{
					if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(obj)))
					{
						return 1L;
					}
					long num = checked(Conversions.ToLong(obj) + 1);
					return num;
				}
				catch (Exception projectError)
				{
					ProjectData.SetProjectError(projectError);
					long num = 1L;
					// Clears the Visual Basic error state set just above, since this exception is
					// absorbed rather than rethrown.
					ProjectData.ClearProjectError();
					long result = num;
					return result;
				}
			}
			catch (Exception projectError2)
			{
				ProjectData.SetProjectError(projectError2);
				Exception ex = projectError2;
				throw new DataAccessException(StringTable.aBm(), ex);
			}
		}

		/// <summary>
		/// Sends only the modified rows of the whole set, in one transaction with only the update
		/// command enlisted. GetChanges yields a copy, so changeSet keeps its rows marked Modified
		/// after success. If nothing is modified, GetChanges returns null, which Update rejects, so
		/// the call ends in rollback and DataAccessException.
		/// </summary>
		public static void UpdateChanges(ChangeSet changeSet)
		{
			MailRegistryTableAdapter adapter = null;
			try
			{
				adapter = new MailRegistryTableAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.Update(changeSet.GetChanges(DataRowState.Modified));
				adapter.Transaction.Commit();
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aBN(), ex);
			}
		}

		/// <summary>
		/// Deletes a record in two statements sharing one transaction. The first runs through
		/// MailRegistryAdapter, filtered by ownerId and recordId; the second through a
		/// MailRegistryTableAdapter, by recordId alone. Both commit together or, on any failure,
		/// roll back together, and the error message carries both ids.
		/// </summary>
		public static void TransferRecord(Guid recordId, Guid ownerId)
		{
			Log.DebugFormat(StringTable.aBn(), recordId);
			MailRegistryAdapter mailRegistryAdapter = null;
			try
			{
				Log.DebugFormat(StringTable.aBO(), recordId);
				mailRegistryAdapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
				mailRegistryAdapter.Transaction = mailRegistryAdapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				mailRegistryAdapter.DeleteFromMailRegistryCommand.Transaction = mailRegistryAdapter.Transaction;
				DbAdapterHelper.AddValueParameter(mailRegistryAdapter.DeleteFromMailRegistryCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ownerId)));
				DbAdapterHelper.AddValueParameter(mailRegistryAdapter.DeleteFromMailRegistryCommand, StringTable.aBo(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(recordId)));
				// The count from the first delete is used only in the debug log after commit.
				int rowsUpdated = mailRegistryAdapter.DeleteFromMailRegistryCommand.ExecuteNonQuery();
				// A second adapter on the same shared connection; it reuses the first transaction
				// instead of starting its own, which is what keeps the two deletes atomic.
				AdapterBase recordAdapter = new MailRegistryTableAdapter(ref DbConnectionManager.Connection);
				recordAdapter.Transaction = mailRegistryAdapter.Transaction;
				recordAdapter.DeleteCommand.Transaction = mailRegistryAdapter.Transaction;
				DbAdapterHelper.AddValueParameter(recordAdapter.DeleteCommand, StringTable.WX(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(recordId)));
				recordAdapter.DeleteCommand.ExecuteNonQuery();
				mailRegistryAdapter.Transaction.Commit();
				Log.DebugFormat(StringTable.aBP(), recordId, rowsUpdated);
				Log.DebugFormat(StringTable.aBp(), recordId);
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				mailRegistryAdapter.Transaction.Rollback();
				throw new DataAccessException(string.Format(StringTable.aBQ(), recordId, ownerId), ex);
			}
		}

		/// <summary>
		/// Sets the ordinal of one owner's record by running the command from
		/// GetUpdateRegistryIdCommand directly rather than through DataAdapter.Update. The
		/// affected-row count is discarded, so a recordId that matches nothing still commits
		/// without error.
		/// </summary>
		public static void UpdateOrdinal(Guid ownerId, Guid recordId, int ordinal)
		{
			MailRegistryTableAdapter adapter = null;
			try
			{
				adapter = new MailRegistryTableAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand = adapter.GetUpdateRegistryIdCommand();
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				// If the provider binds parameters by position, the order added here (ordinal,
				// owner, record) must match the placeholders in that command's text.
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.aBq(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ordinal)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ownerId)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.WX(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(recordId)));
				adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aBR(), ex);
			}
		}

		/// <summary>
		/// Writes name to the record with recordId through the command from
		/// GetUpdateRussianPostIdByRegistryIdCommand. Unlike UpdateOrdinal it binds no owner, and,
		/// as there, zero matched rows still commits.
		/// </summary>
		public static void UpdateByName(string name, Guid recordId)
		{
			MailRegistryTableAdapter adapter = null;
			try
			{
				adapter = new MailRegistryTableAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand = adapter.GetUpdateRussianPostIdByRegistryIdCommand();
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.aBr(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(name)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.WX(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(recordId)));
				adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aBS(), ex);
			}
		}

		/// <summary>
		/// Writes amount and the three texts to one record in a single statement and transaction.
		/// Parameters go in the order amount, the three texts, then recordId, and zero matched rows
		/// still commits.
		/// </summary>
		public static void UpdateDetails(double amount, string firstText, string secondText, string thirdText, Guid recordId)
		{
			MailRegistryTableAdapter adapter = null;
			try
			{
				adapter = new MailRegistryTableAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand = adapter.GetUpdateRussianPostInfoByRegistryIdCommand();
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.aBs(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(amount)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.aBT(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstText)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.aBt(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondText)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.aBU(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(thirdText)));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.WX(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(recordId)));
				adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aBu(), ex);
			}
		}

		/// <summary>
		/// Returns the scalar from GetMailCountByRegistryIdCommand for the owner and record, with
		/// no transaction: 3 gives 3, while DBNull or an unconvertible value gives 0. That method
		/// is called three times, so the two parameters reach the executed command only if it
		/// returns the same command object each time.
		/// </summary>
		public static int CountMatches(Guid ownerId, Guid recordId)
		{
			MailRegistryTableAdapter adapter = new MailRegistryTableAdapter(ref DbConnectionManager.Connection);
			try
			{
				DbAdapterHelper.AddValueParameter(adapter.GetMailCountByRegistryIdCommand(), StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ownerId)));
				DbAdapterHelper.AddValueParameter(adapter.GetMailCountByRegistryIdCommand(), StringTable.WX(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(recordId)));
				object obj = RuntimeHelpers.GetObjectValue(adapter.GetMailCountByRegistryIdCommand().ExecuteScalar());
				try
				{
					if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(obj)))
					{
						return 0;
					}
					int result = Conversions.ToInteger(obj);
					return result;
				}
				catch (Exception projectError)
				{
					ProjectData.SetProjectError(projectError);
					int result = 0;
					ProjectData.ClearProjectError();
					return result;
				}
			}
			catch (Exception projectError2)
			{
				ProjectData.SetProjectError(projectError2);
				Exception ex = projectError2;
				throw new DataAccessException(StringTable.aBV(), ex);
			}
		}

		/// <summary>
		/// Writes all pending inserts, updates and deletes of changeSet.A, in its own ReadCommitted
		/// transaction or inside the caller's. When transaction is supplied the caller owns it:
		/// this method neither commits nor rolls it back, even on failure, and only rethrows.
		/// </summary>
		public static void SaveChanges(ChangeSet changeSet, IDbTransaction transaction = null)
		{
			MailRegistryTableAdapter adapter = new MailRegistryTableAdapter(ref DbConnectionManager.Connection);
			try
			{
				if (transaction == null)
				{
					adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				}
				else
				{
					adapter.Transaction = transaction;
				}
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;
				// The delete command needs this Guid parameter, named by StringTable.WX(), before
				// deleted rows are sent; the adapter is new per call, so it is added once.
				DbAdapterHelper.AddSizedParameter(adapter.DataAdapter.DeleteCommand, StringTable.WX(), DbType.Guid, 0, StringTable.LocalText697());
				// Each state is sent separately so all inserts run before any update, and all
				// updates before any delete; GetChanges returns null for a state with no rows,
				// hence the checks. For example, 2 added, 0 modified and 1 deleted make two
				// UpdateTable calls.
				if (changeSet.A.GetChanges(DataRowState.Added) != null)
				{
					// UpdateTable receives a copy, so changeSet.A still shows these changes as
					// pending after a successful save.
					DbAdapterHelper.UpdateTable(adapter.DataAdapter, changeSet.A.GetChanges(DataRowState.Added));
				}
				if (changeSet.A.GetChanges(DataRowState.Modified) != null)
				{
					DbAdapterHelper.UpdateTable(adapter.DataAdapter, changeSet.A.GetChanges(DataRowState.Modified));
				}
				if (changeSet.A.GetChanges(DataRowState.Deleted) != null)
				{
					DbAdapterHelper.UpdateTable(adapter.DataAdapter, changeSet.A.GetChanges(DataRowState.Deleted));
				}
				if (transaction == null)
				{
					adapter.Transaction.Commit();
				}
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				if (transaction == null)
				{
					// The null-conditional skips the rollback when no transaction was assigned.
					adapter.Transaction?.Rollback();
				}
				throw new DataAccessException(StringTable.aBv(), ex);
			}
		}
	}
}
