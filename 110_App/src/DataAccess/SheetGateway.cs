/*
 * Reads and writes sheet data in SheetData2 through ReportCommands on the shared
 * DbConnectionManager.Connection, with a new command set for each call. Loaders bind the sheet id
 * and can extend the select text with a caller filter; LoadSheetWithParameters also attaches
 * caller-built parameters for that filter. Writes use a ReadCommitted transaction that is
 * committed on success and rolled back on failure. Errors are rethrown as DataAccessException.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Data;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DataAccess
{
	[ComVisible(true)]
	public class SheetGateway
	{
		private static log4net.ILog log = AmaCore.LogFactory.A();

		/// <summary>
		/// Fills a SheetData2 from SecondaryCommand for sheetId. A non-empty filter is appended to
		/// the command text between StringTable.aau and aB. CompareString treats null as empty, so
		/// a null or empty filter leaves the text unchanged.
		/// </summary>
		public static SheetData2 LoadSheet(Guid sheetId, string filter = "")
		{
			try
			{
				ReportCommands commands = new ReportCommands(ref DbConnectionManager.Connection);
				SheetData2 data = new SheetData2();
				if (Operators.CompareString(filter, string.Empty, false) != 0)
				{
					global::System.Data.IDbCommand command = commands.SecondaryCommand;
					// target is only an alias of command, so the next line appends to that
					// command's own text.
					ref global::System.Data.IDbCommand target = ref command;
					command.CommandText = target.CommandText + StringTable.aau() + filter + StringTable.aB();
				}
				DbAdapterHelper.AddValueParameter(commands.SecondaryCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sheetId)));
				commands.DataAdapter.SelectCommand = commands.SecondaryCommand;
				commands.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJn(), error);
			}
		}

		/// <summary>
		/// Loads through SelectCommand with a different parameter name than LoadSheet and logs a
		/// warning with the class name on each call.
		/// </summary>
		public static SheetData2 LoadSheetLogged(Guid sheetId)
		{
			log.WarnFormat(StringTable.ue(), typeof(SheetGateway).Name);
			try
			{
				ReportCommands commands = new ReportCommands(ref DbConnectionManager.Connection);
				SheetData2 data = new SheetData2();
				DbAdapterHelper.AddValueParameter(commands.SelectCommand, StringTable.LocalText644(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sheetId)));
				commands.DataAdapter.SelectCommand = commands.SelectCommand;
				commands.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJO(), error);
			}
		}

		/// <summary>
		/// Casts the value from data.A.g to DebtorPropertyRow and assigns a new Guid to its A
		/// member, which InsertSheet later returns.
		/// </summary>
		public static SheetData2.DebtorPropertyRow NewSheetRow(SheetData2 data)
		{
			SheetData2.DebtorPropertyRow row = (SheetData2.DebtorPropertyRow)data.A.g();
			row.A = Guid.NewGuid();
			return row;
		}

		/// <summary>
		/// Saves the Added rows of data.A in one transaction and returns the A value of the first
		/// Added row, which is the Guid NewSheetRow assigned.
		/// </summary>
		public static Guid InsertSheet(SheetData2 data)
		{
			ReportCommands commands = null;
			try
			{
				commands = new ReportCommands(ref DbConnectionManager.Connection);
				commands.Transaction = commands.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				commands.DataAdapter.InsertCommand.Transaction = commands.Transaction;
				DbAdapterHelper.UpdateTable(commands.DataAdapter, data.A.GetChanges(global::System.Data.DataRowState.Added));
				SheetData2.DebtorPropertyRow added = (SheetData2.DebtorPropertyRow)data.A.GetChanges(global::System.Data.DataRowState.Added).Rows[0];
				commands.Transaction.Commit();
				return added.A;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				commands.Transaction.Rollback();
				throw new DataAccessException(StringTable.aJo(), error);
			}
		}

		/// <summary>
		/// Sends only the Modified rows through DataAdapter.Update. With none, GetChanges returns
		/// null and the call ends in DataAccessException.
		/// </summary>
		public static void UpdateSheet(SheetData2 data)
		{
			ReportCommands commands = null;
			try
			{
				commands = new ReportCommands(ref DbConnectionManager.Connection);
				commands.Transaction = commands.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				commands.DataAdapter.UpdateCommand.Transaction = commands.Transaction;
				commands.DataAdapter.Update(data.GetChanges(global::System.Data.DataRowState.Modified));
				commands.Transaction.Commit();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				commands.Transaction.Rollback();
				throw new DataAccessException(StringTable.aJP(), error);
			}
		}

		/// <summary>
		/// Deletes by sheetId through DeleteCommand in its own transaction; the affected-row count
		/// is not checked.
		/// </summary>
		public static void DeleteSheet(Guid sheetId)
		{
			ReportCommands commands = null;
			try
			{
				commands = new ReportCommands(ref DbConnectionManager.Connection);
				commands.Transaction = commands.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				commands.DeleteCommand.Transaction = commands.Transaction;
				DbAdapterHelper.AddValueParameter(commands.DeleteCommand, StringTable.LocalText644(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sheetId)));
				commands.DeleteCommand.ExecuteNonQuery();
				commands.Transaction.Commit();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				commands.Transaction.Rollback();
				throw new DataAccessException(StringTable.aJp(), error);
			}
		}

		/// <summary>
		/// Runs SummaryCommand as a scalar query for sheetId and converts the result to long; a
		/// DBNull result gives 0.
		/// </summary>
		public static long CountSheetRows(Guid sheetId)
		{
			try
			{
				ReportCommands commands = new ReportCommands(ref DbConnectionManager.Connection);
				DbAdapterHelper.AddValueParameter(commands.SummaryCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sheetId)));
				object value = RuntimeHelpers.GetObjectValue(commands.SummaryCommand.ExecuteScalar());
				bool flag = Information.IsDBNull(RuntimeHelpers.GetObjectValue(value));
				long result;
				if (flag)
				{
					result = 0L;
				}
				else
				{
					result = Conversions.ToLong(value);
				}
				return result;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJg(), error);
			}
		}

		/// <summary>
		/// Works like LoadSheet, but when filter is non-empty each item in parameters is added to
		/// the select command, and filter, with StringTable.uN replaced by un, is appended with no
		/// surrounding text. With an empty filter the parameters are ignored. With a non-empty
		/// filter, parameters must be non-null and hold only IDbDataParameter items, or the cast
		/// fails and the call ends in DataAccessException.
		/// </summary>
		public static SheetData2 LoadSheetWithParameters(Guid sheetId, string filter, global::System.Collections.ArrayList parameters)
		{
			ReportCommands commands;
			SheetData2 data;
			try
			{
				commands = new ReportCommands(ref DbConnectionManager.Connection);
				data = new SheetData2();
				commands.DataAdapter.SelectCommand = commands.SecondaryCommand;
				DbAdapterHelper.AddValueParameter(commands.SecondaryCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sheetId)));
				if (Operators.CompareString(filter, string.Empty, false) != 0)
				{
					global::System.Collections.IEnumerator enumerator = default(global::System.Collections.IEnumerator);
					try
					{
						enumerator = parameters.GetEnumerator();
						while (enumerator.MoveNext())
						{
							global::System.Data.IDbDataParameter parameter = (global::System.Data.IDbDataParameter)enumerator.Current;
							commands.DataAdapter.SelectCommand.Parameters.Add(parameter);
						}
					}
					finally
					{
						if (enumerator is global::System.IDisposable)
						{
							(enumerator as global::System.IDisposable).Dispose();
						}
					}
					filter = filter.Replace(StringTable.uN(), StringTable.un());
					global::System.Data.IDbCommand command = commands.DataAdapter.SelectCommand;
					ref global::System.Data.IDbCommand target = ref command;
					command.CommandText = target.CommandText + filter;
				}
				commands.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception error = ex;
				throw new DataAccessException(StringTable.aJn(), error);
			}
		}
	}
}
