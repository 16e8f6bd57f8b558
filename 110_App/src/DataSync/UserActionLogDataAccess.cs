/*
 * Reads, pages, counts and writes user action log rows through a LogTableAdapter on the shared
 * DbConnectionManager.Connection and fills ActionLogDataSet instances. The read methods borrow
 * different prepared command slots on the adapter as their select, so the name of a slot does not
 * describe the query it holds. GetLogPage and CountLogs share ApplyFilter, which appends a
 * condition clause and its parameters to the command text, so a page and its total count cover the
 * same rows. GetLogPage then adds ordering through ApplySort. The write methods run inside a
 * ReadCommitted transaction, and all methods wrap failures in DataAccessException.
 */
using System;
using System.Data;
using System.Text;
using GARTARO.Domain;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DataSync
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class UserActionLogDataAccess
	{
		private static ILog log = AmaCore.LogFactory.A();

		public static ActionLogDataSet GetLogById(Guid id)
		{
			log.WarnFormat(StringTable.ue(), typeof(UserActionLogDataAccess).Name);
			try
			{
				LogTableAdapter worker = new LogTableAdapter(ref DbConnectionManager.Connection);
				ActionLogDataSet logs = new ActionLogDataSet();
				worker.DataAdapter.SelectCommand = ((AdapterBase)worker).SelectCommand;
				// The id goes through RecordHelper.ToDbValue and is bound to the select command.
				DbAdapterHelper.AddValueParameter(worker.DataAdapter.SelectCommand, StringTable.aQX(), RecordHelper.ToDbValue(id));
				worker.DataAdapter.Fill(logs);
				return logs;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.aQx(), ex);
			}
		}

		public static ActionLogDataSet GetAllLogs()
		{
			try
			{
				LogTableAdapter worker = new LogTableAdapter(ref DbConnectionManager.Connection);
				ActionLogDataSet logs = new ActionLogDataSet();
				worker.DataAdapter.SelectCommand = worker.SecondaryCommand;
				worker.DataAdapter.Fill(logs);
				return logs;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.aQY(), ex);
			}
		}

		public static ActionLogDataSet GetAllLogsDetailed()
		{
			try
			{
				LogTableAdapter worker = new LogTableAdapter(ref DbConnectionManager.Connection);
				ActionLogDataSet logs = new ActionLogDataSet();
				// The adapter's DeleteCommand is used here as the select command for the detailed
				// listing.
				worker.DataAdapter.SelectCommand = worker.DeleteCommand;
				worker.DataAdapter.Fill(logs);
				return logs;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.aQy(), ex);
			}
		}

		public static ActionLogDataSet GetLogPage(int CurrentPage, int RecordsCount, UserActionLogFilter Filter)
		{
			try
			{
				LogTableAdapter worker = new LogTableAdapter(ref DbConnectionManager.Connection);
				ActionLogDataSet logs = new ActionLogDataSet();
				worker.DataAdapter.SelectCommand = worker.InsertCommand;
				// The filter must be applied before the sort, because both append to CommandText
				// and the ordering has to follow the condition clause. A null Filter throws, and
				// the exception is wrapped.
				ApplyFilter(worker.DataAdapter.SelectCommand, Filter);
				ApplySort(worker.DataAdapter.SelectCommand, Filter);
				// The start record is (CurrentPage - 1) * RecordsCount, so pages count from 1:
				// page 3 with 20 records starts at record 40 and reads 20 rows. The checked
				// product turns an overflow into an exception, which is then wrapped in
				// DataAccessException.
				DbAdapterHelper.FillDataSet(worker.DataAdapter, logs, checked((CurrentPage - 1) * RecordsCount), RecordsCount, StringTable.aQZ());
				return logs;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.aQz(), ex);
			}
		}

		public static ActionLogDataSet GetLogsByManagerId(Guid managerId)
		{
			try
			{
				LogTableAdapter worker = new LogTableAdapter(ref DbConnectionManager.Connection);
				ActionLogDataSet logs = new ActionLogDataSet();
				worker.DataAdapter.SelectCommand = worker.GetSelectEarliestCommand();
				// Unlike the other lookups, this binds the id as an explicit DbType.Guid parameter
				// rather than through RecordHelper.ToDbValue.
				DbAdapterHelper.AddParameter(worker.DataAdapter.SelectCommand, StringTable.LocalText649(), managerId, DbType.Guid);
				worker.DataAdapter.Fill(logs);
				return logs;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.aqA(), ex);
			}
		}

		private static void ApplyFilter(IDbCommand Command, UserActionLogFilter Filter)
		{
			// Conditions collect in the builder, and each condition after the first is preceded by
			// the separator text. The matching parameters are added to Command at the same time.
			StringBuilder stringBuilder = new StringBuilder();
			DateTime? dateBegin = Filter.DateBegin;
			// DateFinish is only read when DateBegin has a value, so a finish date on its own adds
			// no condition.
			if (dateBegin.HasValue)
			{
				DateTime value = dateBegin.GetValueOrDefault();
				DateTime? dateFinish = Filter.DateFinish;
				if (dateFinish.HasValue)
				{
					DateTime value2 = dateFinish.GetValueOrDefault();
					stringBuilder.Append(StringTable.aqa());
					DbAdapterHelper.AddParameter(Command, StringTable.aqB(), value, DbType.DateTime);
					DbAdapterHelper.AddParameter(Command, StringTable.aqb(), value2, DbType.DateTime);
				}
				else
				{
					stringBuilder.Append(StringTable.aqC());
					DbAdapterHelper.AddParameter(Command, StringTable.aqB(), value, DbType.DateTime);
				}
			}
			if (!string.IsNullOrEmpty(Filter.ActEvent))
			{
				if (stringBuilder.Length > 0)
				{
					stringBuilder.Append(StringTable.CachedString772());
				}
				// ActEvent is first formatted through a template string, and the formatted value
				// is bound as the parameter rather than the raw text.
				string value3 = string.Format(StringTable.acY(), Filter.ActEvent);
				stringBuilder.Append(StringTable.aqc());
				DbAdapterHelper.AddValueParameter(Command, StringTable.aqD(), value3);
			}
			if (!string.IsNullOrEmpty(Filter.AuthorUsername))
			{
				if (stringBuilder.Length > 0)
				{
					stringBuilder.Append(StringTable.CachedString772());
				}
				stringBuilder.Append(StringTable.aqd());
				DbAdapterHelper.AddValueParameter(Command, StringTable.aqE(), Filter.AuthorUsername);
			}
			if (!string.IsNullOrEmpty(Filter.ProcedureName))
			{
				if (stringBuilder.Length > 0)
				{
					stringBuilder.Append(StringTable.CachedString772());
				}
				// The text of the procedure name condition differs between Npgsql connections and
				// all other connection kinds.
				if (DbConnectionManager.GetConnectionKind(Command.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
				{
					stringBuilder.Append(StringTable.aqe());
				}
				else
				{
					stringBuilder.Append(StringTable.aqF());
				}
				DbAdapterHelper.AddValueParameter(Command, StringTable.aqf(), Filter.ProcedureName);
			}
			if (!string.IsNullOrEmpty(Filter.NameSection))
			{
				if (stringBuilder.Length > 0)
				{
					stringBuilder.Append(StringTable.CachedString772());
				}
				stringBuilder.Append(StringTable.aqG());
				DbAdapterHelper.AddValueParameter(Command, StringTable.aqg(), Filter.NameSection);
			}
			// With no conditions collected, the command text is left as it is. Otherwise the
			// conditions are wrapped by a template and appended. For example, setting DateBegin
			// and AuthorUsername gives the date condition, then the separator, then the author
			// condition.
			if (stringBuilder.Length > 0)
			{
				IDbCommand dbCommand = Command;
				string text = dbCommand.CommandText;
				dbCommand.CommandText = text + string.Format(StringTable.aqH(), stringBuilder.ToString());
			}
		}

		private static void ApplySort(IDbCommand Command, UserActionLogFilter Filter)
		{
			// NoSort leaves the command untouched; any other value appends an ordering clause
			// built from a column text and a direction.
			if (Filter.SortBy != UserActionLogSortBy.NoSort)
			{
				string text = string.Empty;
				switch (Filter.SortBy)
				{
					case UserActionLogSortBy.DateChange:
						text = StringTable.aqh();
						break;
					case UserActionLogSortBy.ManagerProcedureName:
						if (DbConnectionManager.GetConnectionKind(Command.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
						{
							text = StringTable.aqI();
						}
						else
						{
							text = StringTable.aqi();
						}
						break;
					case UserActionLogSortBy.Author:
						text = StringTable.aqJ();
						break;
					case UserActionLogSortBy.ActEvent:
						text = StringTable.aqj();
						break;
					case UserActionLogSortBy.Description:
						text = StringTable.aqK();
						break;
					case UserActionLogSortBy.NameSection:
						text = StringTable.aqk();
						break;
				}
				// Interaction.IIf evaluates both direction strings and returns the one chosen by
				// IsSortAscending as an object, so it has to be converted back to a string.
				string text2 = Conversions.ToString(Interaction.IIf(Filter.IsSortAscending, StringTable.aqL(), StringTable.aql()));
				IDbCommand dbCommand = Command;
				string text3 = dbCommand.CommandText;
				dbCommand.CommandText = text3 + string.Format(StringTable.aqM(), text, text2);
			}
		}

		public static int CountLogs(UserActionLogFilter Filter)
		{
			try
			{
				LogTableAdapter worker = new LogTableAdapter(ref DbConnectionManager.Connection);
				// UpdateCommand is used as the select here. Only the filter is applied, since
				// ordering does not change a count.
				worker.DataAdapter.SelectCommand = worker.UpdateCommand;
				ApplyFilter(worker.DataAdapter.SelectCommand, Filter);
				// The scalar result is converted with Conversions.ToInteger; a failure there, as
				// with any other error, becomes a DataAccessException.
				return Conversions.ToInteger(worker.DataAdapter.SelectCommand.ExecuteScalar());
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.aqm(), ex);
			}
		}

		public void UpdateLogs(ActionLogDataSet state)
		{
			LogTableAdapter worker = null;
			try
			{
				worker = new LogTableAdapter(ref DbConnectionManager.Connection);
				worker.Transaction = worker.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				worker.DataAdapter.UpdateCommand.Transaction = worker.Transaction;
				// Only modified rows are written. When there are none, GetChanges returns null and
				// the transaction is committed with no work done.
				DataSet changes = state.GetChanges(DataRowState.Modified);
				if (changes != null)
				{
					worker.DataAdapter.Update(changes);
				}
				worker.Transaction.Commit();
			}
			catch (Exception ex)
			{
				// The null check on Transaction covers a failure while beginning the transaction,
				// after the adapter has been created.
				if (worker != null && worker.Transaction != null)
				{
					worker.Transaction.Rollback();
				}
				throw new DataAccessException(StringTable.aqN(), ex);
			}
		}

		#region Delete
		public void DeleteLog(Guid id)
		{
			LogTableAdapter worker = null;
			try
			{
				worker = new LogTableAdapter(ref DbConnectionManager.Connection);
				worker.Transaction = worker.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				((AdapterBase)worker).DeleteCommand.Transaction = worker.Transaction;
				// The DeleteCommand is reached through the AdapterBase cast; the id is bound to it
				// and the command is executed directly.
				DbAdapterHelper.AddValueParameter(((AdapterBase)worker).DeleteCommand, StringTable.aQX(), RecordHelper.ToDbValue(id));
				((AdapterBase)worker).DeleteCommand.ExecuteNonQuery();
				worker.Transaction.Commit();
			}
			catch (Exception ex)
			{
				if (worker != null && worker.Transaction != null)
				{
					worker.Transaction.Rollback();
				}
				throw new DataAccessException(StringTable.aqn(), ex);
			}
		}
		#endregion

		public static void InsertLogs(ActionLogDataSet source, IDbTransaction DbTrOuter = null)
		{
			LogTableAdapter worker = null;
			try
			{
				worker = new LogTableAdapter(ref DbConnectionManager.Connection);
				// With no outer transaction, this method owns one and commits it. With DbTrOuter,
				// it attaches the caller's transaction and leaves the commit to the caller.
				if (DbTrOuter == null)
				{
					worker.Transaction = worker.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				}
				else
				{
					worker.Transaction = DbTrOuter;
				}
				worker.DataAdapter.InsertCommand.Transaction = worker.Transaction;
				// Only Added rows are inserted; a null change set skips Update.
				ActionLogDataSet addedLogs = (ActionLogDataSet)source.GetChanges(DataRowState.Added);
				if (addedLogs != null)
				{
					worker.DataAdapter.Update(addedLogs);
				}
				if (DbTrOuter == null)
				{
					worker.Transaction.Commit();
				}
			}
			catch (Exception ex)
			{
				// On failure, the rollback runs on whichever transaction is attached, including
				// one supplied by the caller.
				if (worker != null && worker.Transaction != null)
				{
					worker.Transaction.Rollback();
				}
				throw new DataAccessException(StringTable.aqO(), ex);
			}
		}
	}
}
