/*
 * Static data-access methods for one table, each built on a new DocumentTableAdapter that wraps
 * the shared DbConnectionManager.Connection. Reads pick one of the adapter's commands as the
 * select command and add parameters to it. They then clear the table mappings, add a single
 * mapping and fill a new ProcedureHelper data set. Writes start a ReadCommitted transaction on the
 * connection, attach it to the command they use, commit on success and roll back on failure. Every
 * caught exception except the inner one in GetNextSequence is recorded with ProjectData and
 * rethrown wrapped in a DataAccessException that keeps the original as its inner exception.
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
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using log4net;

namespace DataAccess
{
	[ComVisible(true)]
	public class DataRepository
	{
		/// <summary>
		/// Shared logger; in this class only LoadByKey writes to it.
		/// </summary>
		private static ILog log = LogFactory.A();

		/// <summary>
		/// Loads with the adapter's SecondaryCommand and a single parameter holding the constant 4,
		/// so no id narrows the result.
		/// </summary>
		public static ProcedureHelper LoadAll()
		{
			try
			{
				DocumentTableAdapter adapter = new DocumentTableAdapter(ref DbConnectionManager.Connection);
				ProcedureHelper data = new ProcedureHelper();
				// The select command has to be chosen first, because AddValueParameter adds to
				// whatever adapter.DataAdapter.SelectCommand currently refers to.
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aBZ(), RecordHelper.ToDbValue(4));
				// Clearing the mappings before adding one leaves a single source-to-table mapping,
				// so Fill writes the rows into the data set table that mapping names.
				adapter.DataAdapter.TableMappings.Clear();
				adapter.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aLZ());
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				// Records the exception in the Visual Basic error state before it is wrapped and
				// rethrown.
				ProjectData.SetProjectError(ex);
				throw new DataAccessException(StringTable.aLz(), ex);
			}
		}

		/// <summary>
		/// Same steps as LoadAll, but uses the adapter's SelectCommand with the id added before the
		/// constant 4, and logs a warning with the class name on each call.
		/// </summary>
		public static ProcedureHelper LoadByKey(Guid id)
		{
			log.WarnFormat(StringTable.ue(), (object)typeof(DataRepository).Name);

			try
			{
				DocumentTableAdapter adapter = new DocumentTableAdapter(ref DbConnectionManager.Connection);
				ProcedureHelper data = new ProcedureHelper();
				adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aaP(), RecordHelper.ToDbValue(id));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aBZ(), RecordHelper.ToDbValue(4));
				adapter.DataAdapter.TableMappings.Clear();
				adapter.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aLZ());
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				throw new DataAccessException(StringTable.aBw(), ex);
			}
		}

		/// <summary>
		/// Like LoadByKey, but the caller's filter text is appended between two fixed fragments,
		/// and the id goes under a different parameter name.
		/// </summary>
		public static ProcedureHelper LoadByKeyFiltered(Guid id, string filter = "")
		{
			try
			{
				DocumentTableAdapter adapter = new DocumentTableAdapter(ref DbConnectionManager.Connection);
				ProcedureHelper data = new ProcedureHelper();
				adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
				// The comparison is ordinal, and Visual Basic string comparison treats null as
				// empty, so both "" and null leave the command text unchanged.
				if (Operators.CompareString(filter, string.Empty, TextCompare: false) != 0)
				{
					IDbCommand selectCommand = adapter.DataAdapter.SelectCommand;
					selectCommand.CommandText = selectCommand.CommandText + StringTable.aau() + filter + StringTable.aB();
				}
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aBZ(), RecordHelper.ToDbValue(4));
				adapter.DataAdapter.TableMappings.Clear();
				adapter.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aLZ());
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				throw new DataAccessException(StringTable.alA(), ex);
			}
		}

		/// <summary>
		/// Gives the row a newly generated Guid. InsertRecord later returns this value from the
		/// first added row.
		/// </summary>
		public static ProcedureHelper.eqb CreateRow(ProcedureHelper data)
		{
			ProcedureHelper.eqb row = data.A.I();
			row.A = Guid.NewGuid();
			return row;
		}

		/// <summary>
		/// Writes only the rows in the Added state and returns the Guid of the first of them, so
		/// when several rows are added only one id comes back. With no added rows GetChanges yields
		/// null, and the call ends in the catch block with a DataAccessException.
		/// </summary>
		public static Guid InsertRecord(ProcedureHelper data)
		{
			DocumentTableAdapter adapter = null;
			try
			{
				adapter = new DocumentTableAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.TableMappings.Clear();
				adapter.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aLZ());
				// The insert command has to be enlisted in the transaction that was just opened on
				// the connection before UpdateTable runs it.
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.UpdateTable(adapter.DataAdapter, (DataTable)data.A.GetChanges(DataRowState.Added));
				// The row is read before Commit, so a failure here still rolls the insert back.
				ProcedureHelper.eqb row = (ProcedureHelper.eqb)data.A.GetChanges(DataRowState.Added).Rows[0];
				adapter.Transaction.Commit();
				return row.A;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aBx(), ex);
			}
		}

		/// <summary>
		/// Only rows in the Modified state are sent; added and deleted rows in data are left alone.
		/// </summary>
		public static void UpdateRecords(ProcedureHelper data)
		{
			DocumentTableAdapter adapter = null;
			try
			{
				adapter = new DocumentTableAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.TableMappings.Clear();
				adapter.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aLZ());
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.UpdateTable(adapter.DataAdapter, (DataTable)data.A.GetChanges(DataRowState.Modified));
				adapter.Transaction.Commit();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aBY(), ex);
			}
		}

		/// <summary>
		/// Runs the delete command directly instead of going through the DataAdapter. The
		/// affected-row count is ignored, so an id that matches nothing still commits without
		/// error.
		/// </summary>
		public static void DeleteRecord(Guid id)
		{
			DocumentTableAdapter adapter = null;
			try
			{
				adapter = new DocumentTableAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.aaP(), RecordHelper.ToDbValue(id));
				((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.aBy(), ex);
			}
		}

		/// <summary>
		/// Returns Guid.Empty when data.A.g is 0; otherwise returns the A of the first filled row.
		/// </summary>
		public static Guid GetIdByKey(Guid key)
		{
			try
			{
				DocumentTableAdapter adapter = new DocumentTableAdapter(ref DbConnectionManager.Connection);
				ProcedureHelper data = new ProcedureHelper();
				adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aJr(), RecordHelper.ToDbValue(key));
				adapter.DataAdapter.TableMappings.Clear();
				adapter.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aLZ());
				adapter.DataAdapter.Fill(data);
				if (data.A.g == 0)
				{
					return Guid.Empty;
				}
				return data.A[0].A;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				throw new DataAccessException(StringTable.ala(), ex);
			}
		}

		/// <summary>
		/// Returns the scalar result plus one, or 1 when the result is DBNull. For example, a
		/// stored 41 gives 42.
		/// </summary>
		public static long GetNextSequence(Guid id)
		{
			try
			{
				DocumentTableAdapter adapter = new DocumentTableAdapter(ref DbConnectionManager.Connection);
				DbAdapterHelper.AddValueParameter(adapter.SelectLastMailNumberCommand, StringTable.LocalText649(), id);
				DbAdapterHelper.AddValueParameter(adapter.SelectLastMailNumberCommand, StringTable.aBZ(), RecordHelper.ToDbValue(4));
				// Any failure while querying is swallowed here and yields 1, so only errors in
				// building the adapter or adding parameters reach the outer DataAccessException.
				try
				{
					object lastNumber = RuntimeHelpers.GetObjectValue(adapter.SelectLastMailNumberCommand.ExecuteScalar());
					if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(lastNumber)))
					{
						return 1L;
					}
					// At long.MaxValue the checked addition throws OverflowException, which the
					// inner catch turns into 1.
					return checked(Conversions.ToLong(lastNumber) + 1);
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					ProjectData.ClearProjectError();
					return 1L;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				throw new DataAccessException(StringTable.aBz(), ex);
			}
		}

		/// <summary>
		/// Unlike LoadByKeyFiltered, the filter is appended with no surrounding fragments. The
		/// caller's parameters are added only when the filter is non-empty, and they come after the
		/// id and the constant 4.
		/// </summary>
		public static ProcedureHelper LoadWithParameters(Guid id, string filter, ArrayList parameters)
		{
			try
			{
				DocumentTableAdapter adapter = new DocumentTableAdapter(ref DbConnectionManager.Connection);
				ProcedureHelper data = new ProcedureHelper();
				adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aBZ(), RecordHelper.ToDbValue(4));
				if (Operators.CompareString(filter, string.Empty, TextCompare: false) != 0)
				{
					foreach (IDbDataParameter item in parameters)
					{
						adapter.DataAdapter.SelectCommand.Parameters.Add(item);
					}
					// Every occurrence of one string-table fragment in the filter is replaced with
					// another before the filter is appended.
					filter = filter.Replace(StringTable.uN(), StringTable.un());
					IDbCommand selectCommand = adapter.DataAdapter.SelectCommand;
					selectCommand.CommandText = selectCommand.CommandText + filter;
				}
				adapter.DataAdapter.TableMappings.Clear();
				adapter.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aLZ());
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				throw new DataAccessException(StringTable.alA(), ex);
			}
		}
	}
}
