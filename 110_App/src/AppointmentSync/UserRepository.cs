/*
 * Static routines read and write one set of records through a FilteredQueryAdapter built per call
 * on the shared DbConnectionManager.Connection; GetNextOrdinal queries a DocumentTableAdapter
 * instead. Writes run in their own ReadCommitted transaction, committing on success, and rolling
 * back and rethrowing as DataAccessException on failure. Reads fill a fresh RecordSet4 without a
 * transaction. CreateRow stamps the Guid that InsertRecords returns, and the counter and filter
 * methods follow the same patterns as RecordRepository2.
 */
using System;
using System.Collections;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using AmaCore;
using App.Data;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;
using log4net;

namespace AppointmentSync
{
	[ComVisible(true)]
	public class UserRepository
	{
		/// <summary>
		/// Used only by SelectById for its per-call warning.
		/// </summary>
		private static readonly ILog Logger = LogFactory.A();

		public UserRepository()
		{
		}

		/// <summary>
		/// Loads every row the adapter's SecondaryCommand returns; no parameters are bound.
		/// </summary>
		public static RecordSet4 SelectAll()
		{
			RecordSet4 result;
			try
			{
				FilteredQueryAdapter adapter = new FilteredQueryAdapter(ref DbConnectionManager.Connection);
				RecordSet4 recordSet = new RecordSet4();
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				adapter.DataAdapter.Fill(recordSet);
				result = recordSet;
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				throw new DataAccessException(StringTable.aBW(), ex);
			}
			return result;
		}

		/// <summary>
		/// Loads the rows for one id, logging a warning naming this class on each call.
		/// </summary>
		public static RecordSet4 SelectById(Guid id)
		{
			Logger.WarnFormat(StringTable.ue(), typeof(UserRepository).Name);
			RecordSet4 result;
			try
			{
				FilteredQueryAdapter adapter = new FilteredQueryAdapter(ref DbConnectionManager.Connection);
				RecordSet4 recordSet = new RecordSet4();
				// The cast makes this resolve to AdapterBase's SelectCommand, which differs from
				// adapter.SelectCommand only if FilteredQueryAdapter hides that member.
				adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aaP(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
				adapter.DataAdapter.Fill(recordSet);
				result = recordSet;
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				throw new DataAccessException(StringTable.aBw(), ex);
			}
			return result;
		}

		/// <summary>
		/// With a non-empty filter, the text is wrapped between StringTable.aau() and
		/// StringTable.aB() and appended to the base query. The default empty filter, or null,
		/// leaves the query unchanged. Either way the owner parameter is bound afterwards.
		/// </summary>
		public static RecordSet4 SelectFiltered(Guid ownerId, string filter = "")
		{
			RecordSet4 result;
			try
			{
				FilteredQueryAdapter adapter = new FilteredQueryAdapter(ref DbConnectionManager.Connection);
				RecordSet4 recordSet = new RecordSet4();
				adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
				if (Operators.CompareString(filter, string.Empty, TextCompare: false) != 0)
				{
					IDbCommand selectCommand = adapter.DataAdapter.SelectCommand;

					selectCommand.CommandText = string.Concat(string.Concat(string.Concat(selectCommand.CommandText, StringTable.aau()), filter), StringTable.aB());
				}
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ownerId)));
				adapter.DataAdapter.Fill(recordSet);
				result = recordSet;
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				throw new DataAccessException(StringTable.aBX(), ex);
			}
			return result;
		}

		/// <summary>
		/// Gets a row from recordSet.A.H() and stores a fresh Guid in its A, the value
		/// InsertRecords returns as the new key.
		/// </summary>
		public static RecordSet4.RecordRow CreateRow(RecordSet4 recordSet)
		{
			RecordSet4.RecordRow row = recordSet.A.H();
			row.A = Guid.NewGuid();
			return row;
		}

		/// <summary>
		/// Inserts the added rows of recordSet.A in one transaction and returns A of the first.
		/// UpdateTable receives a copy, so the second GetChanges still sees the rows as Added and
		/// the caller's set keeps them pending. With no added rows no key can be read, and the call
		/// ends in rollback and DataAccessException.
		/// </summary>
		public static Guid InsertRecords(RecordSet4 recordSet)
		{
			FilteredQueryAdapter adapter = null;
			Guid result;
			try
			{
				adapter = new FilteredQueryAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				RecordSet4.RecordTable addedRows = (RecordSet4.RecordTable)recordSet.A.GetChanges(DataRowState.Added);
				DbAdapterHelper.UpdateTable(adapter.DataAdapter, addedRows);
				RecordSet4.RecordRow row = (RecordSet4.RecordRow)recordSet.A.GetChanges(DataRowState.Added).Rows[0];
				adapter.Transaction.Commit();
				result = row.A;
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aBx(), ex);
			}
			return result;
		}

		/// <summary>
		/// Sends only the modified rows in one transaction; the caller's set keeps them marked
		/// Modified, and a set with no modified rows ends in DataAccessException.
		/// </summary>
		public static void UpdateRecords(RecordSet4 recordSet)
		{
			FilteredQueryAdapter adapter = null;
			try
			{
				adapter = new FilteredQueryAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.Update(recordSet.GetChanges(DataRowState.Modified));
				adapter.Transaction.Commit();
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aBY(), ex);
			}
		}

		/// <summary>
		/// Deletes by id in its own transaction, binding under StringTable.aaP(), the name
		/// SelectById also uses; zero matched rows still commits.
		/// </summary>
		public static void DeleteById(Guid id)
		{
			FilteredQueryAdapter adapter = null;
			try
			{
				adapter = new FilteredQueryAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DeleteCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.aaP(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
				adapter.DeleteCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aBy(), ex);
			}
		}

		/// <summary>
		/// Returns one more than the scalar from SelectLastMailNumberCommand for the owner and a
		/// fixed second value of 3: 9 gives 10, and DBNull gives 1. Unlike
		/// RecordRepository2.GetNextSequence, the query runs inside the inner try, so a failing
		/// query also returns 1. Only building the adapter or adding parameters raises
		/// DataAccessException.
		/// </summary>
		public static long GetNextOrdinal(Guid ownerId)
		{
			try
			{
				DocumentTableAdapter adapter = new DocumentTableAdapter(ref DbConnectionManager.Connection);
				// ownerId is bound as-is rather than through RecordHelper.ToDbValue.
				// SelectLastMailNumberCommand is called three times, so the parameters reach the
				// executed command only if it returns the same object each time.
				DbAdapterHelper.AddValueParameter(adapter.SelectLastMailNumberCommand(), StringTable.LocalText649(), ownerId);
				DbAdapterHelper.AddValueParameter(adapter.SelectLastMailNumberCommand(), StringTable.aBZ(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(3)));
				try
				{
					object obj = RuntimeHelpers.GetObjectValue(adapter.SelectLastMailNumberCommand().ExecuteScalar());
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
					ProjectData.ClearProjectError();
					long result = num;
					return result;
				}
			}
			catch (Exception projectError2)
			{
				ProjectData.SetProjectError(projectError2);
				Exception ex = projectError2;
				throw new DataAccessException(StringTable.aBz(), ex);
			}
		}

		/// <summary>
		/// Same flow as RecordRepository2.SelectWithFilter: the owner is bound first, and the
		/// caller's parameters and filter text are added only for a non-empty filter. It shares its
		/// error message with SelectFiltered.
		/// </summary>
		public static RecordSet4 SelectWithParameters(Guid ownerId, string filter, ArrayList parameters)
		{
			FilteredQueryAdapter adapter;
			RecordSet4 result;
			IEnumerator enumerator = null;
			try
			{
				adapter = new FilteredQueryAdapter(ref DbConnectionManager.Connection);
				RecordSet4 recordSet = new RecordSet4();
				adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ownerId)));
				if (Operators.CompareString(filter, string.Empty, TextCompare: false) != 0)
				{
					try
					{
						enumerator = parameters.GetEnumerator();
						while (enumerator.MoveNext())
						{
							// Items that are not IDbDataParameter throw InvalidCastException,
							// which ends as DataAccessException.
							IDbDataParameter current = (IDbDataParameter)enumerator.Current;
							adapter.DataAdapter.SelectCommand.Parameters.Add(current);
						}
					}
					finally
					{
						(enumerator as IDisposable)?.Dispose();
					}
					filter = filter.Replace(StringTable.uN(), StringTable.un());
					IDbCommand selectCommand = adapter.DataAdapter.SelectCommand;

					// Appended with no separator, so the filter must start with whatever joins it
					// to the base command text.
					selectCommand.CommandText = string.Concat(selectCommand.CommandText, filter);
				}
				adapter.DataAdapter.Fill(recordSet);
				result = recordSet;
			}
			catch (Exception projectError)
			{
				ProjectData.SetProjectError(projectError);
				Exception ex = projectError;
				throw new DataAccessException(StringTable.aBX(), ex);
			}
			return result;
		}
	}
}
