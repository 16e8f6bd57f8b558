/*
 * Static routines that read and write debtor rows of CreditorRegistry.DebtorsDataSet and listing
 * rows of ItemsForBiddingDataSet through App.Data.DebtDataAccess. Most methods build a fresh
 * DebtDataAccess on DbConnectionManager.Connection, or on a given transaction's connection, and
 * point its DataAdapter at one prepared command. They then bind parameters through
 * DbAdapterHelper, with values converted by RecordHelper.ToDbValue, and fill a new data set or
 * execute the command. Methods taking an optional IDbTransaction enlist in it when one is given;
 * the write methods among them otherwise begin their own ReadCommitted transaction and end it
 * themselves. Most failures are recorded with ProjectData.SetProjectError and rethrown as
 * DataSync.DataAccessException, with the original as inner exception.
 */
#pragma warning disable
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml;
using App.Data2;
using App.Data;
using AmaCore;
using DataSync;
using CreditorRegistry;
using App.Data4;
using App.Resources;

namespace DataAccess
{
	/// <summary>
	/// Holds no instance state; its only field is the shared logger at the end of the class.
	/// </summary>
	[global::System.Runtime.InteropServices.ComVisible(true)]
	public class OrderDataAccess
	{
		/// <summary>
		/// Loads the rows matching id through the adapter's SecondaryCommand. A non-empty filter is
		/// appended to that command's text between two fixed StringTable fragments before the id
		/// parameter is bound, so the filter text becomes part of the SQL as given. An empty filter
		/// leaves the text unchanged. A null filter fails at the Length check and surfaces as
		/// DataAccessException.
		/// </summary>
		public static global::CreditorRegistry.DebtorsDataSet FetchByIdFiltered(global::System.Guid id, string filter = "")
		{
			try
			{
				global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				global::CreditorRegistry.DebtorsDataSet dataSet = new global::CreditorRegistry.DebtorsDataSet();
				if (filter.Length > 0)
				{
					adapter.SecondaryCommand.CommandText = adapter.SecondaryCommand.CommandText + StringTable.aau() + filter + StringTable.aB();
				}
				// The id is bound under the parameter name from StringTable.LocalText649, the same
				// name the other SecondaryCommand lookups in this class use.
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.SecondaryCommand, StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (global::System.Exception ex)
			{
				// SetProjectError records the exception in the Visual Basic runtime's Err state
				// before the exception is wrapped; the wrapper keeps the original as its inner
				// exception.
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJC(), ex2);
			}
		}

		/// <summary>
		/// Loads rows with no parameter bound, into a new data set on each call.
		/// </summary>
		public static global::CreditorRegistry.DebtorsDataSet FetchAll()
		{
			try
			{
				global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				global::CreditorRegistry.DebtorsDataSet dataSet = new global::CreditorRegistry.DebtorsDataSet();
				adapter.DataAdapter.SelectCommand = adapter.DeleteCommand;
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJC(), ex2);
			}
		}

		/// <summary>
		/// Loads the row for id through the adapter's base SelectCommand, bound under
		/// StringTable.LocalText644, and enlists in transaction when one is given. Every call first
		/// logs a warning naming this class. On failure it rolls back whatever transaction the
		/// adapter holds only when the caller passed none, so a caller's transaction is left for
		/// the caller to end.
		/// </summary>
		public static global::CreditorRegistry.DebtorsDataSet FetchByIdInTransaction(global::System.Guid id, global::System.Data.IDbTransaction transaction = null)
		{
			Log.WarnFormat(StringTable.ue(), typeof(OrderDataAccess).Name);
			global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
			try
			{
				global::CreditorRegistry.DebtorsDataSet dataSet = new global::CreditorRegistry.DebtorsDataSet();
				if (transaction != null)
				{
					adapter.Transaction = transaction;
				}
				global::App.Data4.DbAdapterHelper.AddValueParameter(((global::DataSync.AdapterBase)adapter).SelectCommand, StringTable.LocalText644(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.DataAdapter.SelectCommand = ((global::DataSync.AdapterBase)adapter).SelectCommand;
				// The select command takes adapter.Transaction explicitly; when transaction is
				// null this is whatever the adapter held after construction.
				adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				if (transaction == null)
				{
					adapter.Transaction?.Rollback();
				}
				throw new global::DataSync.DataAccessException(StringTable.aJc(), ex2);
			}
		}

		/// <summary>
		/// Returns the Code of the first row that FetchByIdInTransaction finds for id, outside any
		/// transaction. When no row exists it returns an empty string. Errors from the lookup
		/// propagate as DataAccessException.
		/// </summary>
		public static string GetNameById(global::System.Guid id)
		{
			global::CreditorRegistry.DebtorsDataSet dataSet = FetchByIdInTransaction(id, (global::System.Data.IDbTransaction)null);
			string name;
			if (dataSet.Debtors.RowCount > 0)
			{
				name = dataSet.Debtors[0].Code;
			}
			else
			{
				name = string.Empty;
			}
			return name;
		}

		/// <summary>
		/// Loads rows matching both name and id. Both parameters and the select command come from
		/// separate calls to GetSelectByDebitorNameCommand, so the bound values reach the query
		/// only if that method returns the same command instance each time. A given transaction is
		/// set on the select command only.
		/// </summary>
		public static global::CreditorRegistry.DebtorsDataSet FetchByNameAndId(string name, global::System.Guid id, global::System.Data.IDbTransaction transaction = null)
		{
			try
			{
				global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				global::CreditorRegistry.DebtorsDataSet dataSet = new global::CreditorRegistry.DebtorsDataSet();
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.GetSelectByDebitorNameCommand(), StringTable.aJD(), global::App.Data4.RecordHelper.ToDbValue(name));
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.GetSelectByDebitorNameCommand(), StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.DataAdapter.SelectCommand = adapter.GetSelectByDebitorNameCommand();
				if (transaction != null)
				{
					adapter.DataAdapter.SelectCommand.Transaction = transaction;
				}
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJd(), ex2);
			}
		}

		/// <summary>
		/// Returns one text per row of the query from StringTable.aJE, bound to id. Each text is
		/// the row's label column, a fixed separator and the name of the asset kind looked up from
		/// the row's kind id. The list is built completely before the reader is disposed, so
		/// callers get a materialized list, not a lazy sequence. No rows give an empty list.
		/// </summary>
		public static global::System.Collections.Generic.IEnumerable<string> ListLabelsById(global::System.Guid id)
		{
			string commandText = StringTable.aJE();
			try
			{
				using (global::System.Data.IDbCommand command = global::App.Data4.DbConnectionManager.Connection.CreateCommand())
				{
					command.CommandText = commandText;
					global::App.Data4.DbAdapterHelper.AddValueParameter(command, StringTable.wK(), id);
					using (global::System.Data.IDataReader dataReader = command.ExecuteReader())
					{
						global::System.Collections.Generic.List<string> labels = new global::System.Collections.Generic.List<string>();
						while (dataReader.Read())
						{
							object kindValue = dataReader[StringTable.CachedString742()];
							global::System.Guid kindId;
							// A null or DBNull kind becomes Guid.Empty, which is still passed to
							// FindAssetType; each row makes its own FindAssetType call outside any
							// transaction.
							if (kindValue == null || global::System.Convert.IsDBNull(kindValue))
							{
								kindId = default(global::System.Guid);
							}
							else
							{
								kindId = (global::System.Guid)kindValue;
							}
							string kindName = global::App.Data4.RecordHelper.GetAssetKindName(global::App.Data4.RecordHelper.FindAssetType(kindId, (global::System.Data.IDbTransaction)null));
							object label = dataReader[StringTable.Ks()];
							// Operators.AddObject applies Visual Basic late-bound addition to the
							// object label and the two strings, and Conversions.ToString turns the
							// result into the stored text.
							labels.Add(Conversions.ToString(Operators.AddObject(Operators.AddObject(label, StringTable.LocalText487()), kindName)));
						}
						return labels;
					}
				}
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJe(), ex2);
			}
		}

		/// <summary>
		/// Creates a debtor row for dataSet with a new RecordId generated here, so the key exists
		/// before any insert.
		/// </summary>
		public static global::CreditorRegistry.DebtorsDataSet.DebtorsRow CreateLineRow(global::CreditorRegistry.DebtorsDataSet dataSet)
		{
			global::CreditorRegistry.DebtorsDataSet.DebtorsRow row = dataSet.Debtors.CreateRow();
			row.RecordId = global::System.Guid.NewGuid();
			return row;
		}

		/// <summary>
		/// Inserts every row of dataSet.Debtors in Added state and returns the RecordId of the
		/// first one. With no transaction it begins a ReadCommitted one on the adapter's
		/// connection, commits after the insert and rolls back on failure; a given transaction is
		/// only enlisted. GetChanges returns a copy, so the original rows keep their Added state
		/// after this call. With no added rows GetChanges yields null, and the call ends in
		/// DataAccessException.
		/// </summary>
		public static global::System.Guid InsertAdded(global::CreditorRegistry.DebtorsDataSet dataSet, global::System.Data.IDbTransaction transaction = null)
		{
			global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
			try
			{
				if (transaction != null)
				{
					adapter.Transaction = transaction;
				}
				else
				{
					// The new transaction is stored on the adapter so that the catch block can
					// roll it back.
					adapter.Transaction = adapter.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				}
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				global::CreditorRegistry.DebtorsDataSet.DebtorsTable addedTable = (global::CreditorRegistry.DebtorsDataSet.DebtorsTable)dataSet.Debtors.GetChanges(global::System.Data.DataRowState.Added);
				global::App.Data4.DbAdapterHelper.UpdateTable(adapter.DataAdapter, addedTable);
				// The id is read from a second GetChanges on the original table, which still lists
				// the rows as Added, so it belongs to the first added row in table order.
				global::CreditorRegistry.DebtorsDataSet.DebtorsRow addedRow = (global::CreditorRegistry.DebtorsDataSet.DebtorsRow)dataSet.Debtors.GetChanges(global::System.Data.DataRowState.Added).Rows[0];
				if (transaction == null)
				{
					adapter.Transaction.Commit();
				}
				return addedRow.RecordId;
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				if (transaction == null)
				{
					adapter.Transaction?.Rollback();
				}
				throw new global::DataSync.DataAccessException(StringTable.aJF(), ex2);
			}
		}

		/// <summary>
		/// Writes the Modified rows of dataSet through the adapter's UpdateCommand. It uses the
		/// caller's transaction, or else a ReadCommitted one that it begins, commits, and rolls
		/// back on failure. Only rows in Modified state are sent; added and deleted rows are not.
		/// The original rows keep their state, because Update works on the GetChanges copy.
		/// </summary>
		public static void UpdateModified(global::CreditorRegistry.DebtorsDataSet dataSet, global::System.Data.IDbTransaction transaction = null)
		{
			// Declared outside the try so the catch block can reach adapter.Transaction.
			global::App.Data.DebtDataAccess adapter = null;
			try
			{
				adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				if (transaction == null)
				{
					adapter.Transaction = adapter.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				}
				else
				{
					adapter.Transaction = transaction;
				}
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.Update(dataSet.GetChanges(global::System.Data.DataRowState.Modified));
				if (transaction == null)
				{
					adapter.Transaction.Commit();
				}
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				if (transaction == null)
				{
					adapter.Transaction?.Rollback();
				}
				throw new global::DataSync.DataAccessException(StringTable.aJf(), ex2);
			}
		}

		/// <summary>
		/// Deletes the record for id in a ReadCommitted transaction of its own. The command from
		/// TransactionDataAccess.CreateTransactionByIdCommand for the same id runs first, then the
		/// adapter's DeleteCommand, both in that transaction, so either both take effect or neither
		/// does. The returned count is what the DeleteCommand execution reports and does not
		/// include rows touched by the first command.
		/// </summary>
		public static int DeleteById(global::System.Guid id)
		{
			global::App.Data.DebtDataAccess adapter = null;
			try
			{
				adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				((global::DataSync.AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
				global::App.Data4.DbAdapterHelper.AddValueParameter(((global::DataSync.AdapterBase)adapter).DeleteCommand, StringTable.LocalText644(), global::App.Data4.RecordHelper.ToDbValue(id));
				global::App.Data2.TransactionDataAccess transactionAdapter = new global::App.Data2.TransactionDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				global::System.Data.IDbCommand transactionCommand = transactionAdapter.CreateTransactionByIdCommand(id);
				transactionCommand.Transaction = adapter.Transaction;
				transactionCommand.ExecuteNonQuery();
				int deleted = ((global::DataSync.AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
				return deleted;
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				adapter.Transaction.Rollback();
				throw new global::DataSync.DataAccessException(StringTable.aJG(), ex2);
			}
		}

		/// <summary>
		/// Runs the adapter's SelectCommand as a scalar query for id and returns its value as a
		/// long, with DBNull giving 0. It enlists in transaction when one is given and never
		/// begins, commits or rolls back one itself.
		/// </summary>
		public static long CountById(global::System.Guid id, global::System.Data.IDbTransaction transaction = null)
		{
			try
			{
				global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				if (transaction != null)
				{
					adapter.Transaction = transaction;
				}
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.SelectCommand, StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.SelectCommand.Transaction = adapter.Transaction;
				object result = adapter.SelectCommand.ExecuteScalar();
				if (global::System.Convert.IsDBNull(result))
				{
					return 0L;
				}
				return Conversions.ToLong(result);
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJg(), ex2);
			}
		}

		/// <summary>
		/// Loads rows for id and since, binding the date under the StringTable.zn parameter name
		/// next to the id.
		/// </summary>
		public static global::CreditorRegistry.DebtorsDataSet FetchSinceDate(global::System.Guid id, global::System.DateTime since)
		{
			try
			{
				global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				global::CreditorRegistry.DebtorsDataSet dataSet = new global::CreditorRegistry.DebtorsDataSet();
				adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.zn(), global::App.Data4.RecordHelper.ToDbValue(since));
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJH(), ex2);
			}
		}

		/// <summary>
		/// Loads rows for id; when extended is true, a fixed StringTable fragment is appended to
		/// the select text before the id is bound.
		/// </summary>
		public static global::CreditorRegistry.DebtorsDataSet FetchByIdWithFlag(global::System.Guid id, bool extended = false)
		{
			try
			{
				global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				global::CreditorRegistry.DebtorsDataSet dataSet = new global::CreditorRegistry.DebtorsDataSet();
				adapter.DataAdapter.SelectCommand = adapter.UpdateCommand;
				if (extended)
				{
					adapter.DataAdapter.SelectCommand.CommandText = adapter.DataAdapter.SelectCommand.CommandText + StringTable.aJh();
				}
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJH(), ex2);
			}
		}

		/// <summary>
		/// Runs the same SecondaryCommand lookup as FetchByIdFiltered without a filter, but on
		/// connection when one is supplied and otherwise on the shared
		/// DbConnectionManager.Connection. The connection is passed by reference through the local
		/// variable, so the shared field itself is never handed over by reference here. A given
		/// transaction is applied to the select command.
		/// </summary>
		public static global::CreditorRegistry.DebtorsDataSet FetchByIdOnConnection(global::System.Guid id, global::System.Data.IDbTransaction transaction = null, global::System.Data.IDbConnection connection = null)
		{
			if (connection == null)
			{
				connection = global::App.Data4.DbConnectionManager.Connection;
			}
			global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref connection);
			try
			{
				global::CreditorRegistry.DebtorsDataSet dataSet = new global::CreditorRegistry.DebtorsDataSet();
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				if (transaction != null)
				{
					adapter.DataAdapter.SelectCommand.Transaction = transaction;
				}
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJI(), ex2);
			}
		}

		/// <summary>
		/// Binds the same id and since parameters as FetchSinceDate, but to
		/// GetSelectDebtsCollectionCommand.
		/// </summary>
		public static global::CreditorRegistry.DebtorsDataSet FetchSinceDateAlternate(global::System.Guid id, global::System.DateTime since)
		{
			try
			{
				global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				global::CreditorRegistry.DebtorsDataSet dataSet = new global::CreditorRegistry.DebtorsDataSet();
				adapter.DataAdapter.SelectCommand = adapter.GetSelectDebtsCollectionCommand();
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.zn(), global::App.Data4.RecordHelper.ToDbValue(since));
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJH(), ex2);
			}
		}

		/// <summary>
		/// Loads rows for id through SecondaryCommand, extended by a condition supplied by the
		/// caller. When condition is neither empty nor null (Visual Basic CompareString treats null
		/// as empty), every item of parameters is added to the select command and must be an
		/// IDbDataParameter. The condition, after one StringTable text is replaced by another, is
		/// then appended to the command text. With an empty condition, parameters is ignored.
		/// </summary>
		public static global::CreditorRegistry.DebtorsDataSet FetchByIdWithParameters(global::System.Guid id, string condition, global::System.Collections.ArrayList parameters)
		{
			try
			{
				global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				global::CreditorRegistry.DebtorsDataSet dataSet = new global::CreditorRegistry.DebtorsDataSet();
				adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.SecondaryCommand, StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				if (Operators.CompareString(condition, string.Empty, false) != 0)
				{
					foreach (object parameter in parameters)
					{
						adapter.DataAdapter.SelectCommand.Parameters.Add((global::System.Data.IDbDataParameter)parameter);
					}
					condition = condition.Replace(StringTable.uN(), StringTable.un());
					adapter.DataAdapter.SelectCommand.CommandText = adapter.DataAdapter.SelectCommand.CommandText + condition;
				}
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJC(), ex2);
			}
		}

		/// <summary>
		/// Builds an element named by StringTable.KU with two children: the row's Code and its net
		/// amount. The net is Balance minus Interest, Ceiling and Limit, each skipped when null,
		/// formatted by CommonHelpers.DoubleToText; for example, Balance 100, Interest 5, Ceiling
		/// null and Limit 20 give 75. The element is created by document but not appended to it, so
		/// the caller places it.
		/// </summary>
		public static global::System.Xml.XmlNode ToXmlNode(global::CreditorRegistry.DebtorsDataSet.DebtorsRow row, global::System.Xml.XmlDocument document)
		{
			global::System.Xml.XmlElement element = document.CreateElement(StringTable.KU());
			global::System.Xml.XmlNode child = document.CreateElement(StringTable.Ks());
			child.InnerText = row.Code;
			element.AppendChild(child);
			child = document.CreateElement(StringTable.aJi());
			// Unlike ComputeNetAmount, this subtraction stays in double, so fractional results can
			// carry binary rounding residue into the text.
			double net = row.Balance;
			if (!row.IsInterestNull())
			{
				net -= row.Interest;
			}
			if (!row.IsCeilingNull())
			{
				net -= row.Ceiling;
			}
			if (!row.IsLimitNull())
			{
				net -= row.Limit;
			}
			child.InnerText = global::AmaCore.CommonHelpers.DoubleToText(net);
			element.AppendChild(child);
			return element;
		}

		/// <summary>
		/// Sets the flag on the row for id through GetUpdateHasPinnedFileCommand, binding flag
		/// under StringTable.VH and id under StringTable.LocalText644. Without a transaction it
		/// begins, commits and on failure rolls back its own ReadCommitted transaction; with one it
		/// enlists in it.
		/// </summary>
		public static void SetActiveFlag(global::System.Guid id, bool flag, global::System.Data.IDbTransaction transaction = null)
		{
			global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
			try
			{
				if (transaction == null)
				{
					adapter.Transaction = adapter.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				}
				else
				{
					adapter.Transaction = transaction;
				}
				adapter.DataAdapter.UpdateCommand = adapter.GetUpdateHasPinnedFileCommand();
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.VH(), global::App.Data4.RecordHelper.ToDbValue(flag));
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.LocalText644(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
				if (transaction == null)
				{
					adapter.Transaction.Commit();
				}
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				adapter.Transaction.Rollback();
				throw new global::DataSync.DataAccessException(StringTable.Vh(), ex2);
			}
		}

		/// <summary>
		/// Runs GetUpdateHasPinnedFileAllToFalseCommand with the StringTable.VH parameter fixed to
		/// false, in its own ReadCommitted transaction. The transaction is committed on success and
		/// rolled back on failure. The method takes no transaction argument, so it cannot join a
		/// caller's transaction.
		/// </summary>
		public static void DeactivateAll()
		{
			global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
			try
			{
				adapter.Transaction = adapter.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand = adapter.GetUpdateHasPinnedFileAllToFalseCommand();
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.VH(), global::App.Data4.RecordHelper.ToDbValue(false));
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				adapter.Transaction.Rollback();
				throw new global::DataSync.DataAccessException(StringTable.Vh(), ex2);
			}
		}

		/// <summary>
		/// Loads rows for id through GetSelectOutstandingDebtCommand into a new data set.
		/// </summary>
		public static global::CreditorRegistry.DebtorsDataSet FetchByKey(global::System.Guid id)
		{
			try
			{
				global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				global::CreditorRegistry.DebtorsDataSet dataSet = new global::CreditorRegistry.DebtorsDataSet();
				adapter.DataAdapter.SelectCommand = adapter.GetSelectOutstandingDebtCommand();
				global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), global::App.Data4.RecordHelper.ToDbValue(id));
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJJ(), ex2);
			}
		}

		/// <summary>
		/// Loads listing rows for id into a new ItemsForBiddingDataSet and returns only its
		/// ListingTable. The id is bound with an explicit DbType.Guid rather than through
		/// ToDbValue.
		/// </summary>
		public static global::DataSync.ItemsForBiddingDS.ListingDataTable FetchDetailsTable(global::System.Guid id)
		{
			try
			{
				global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				global::System.Data.IDbCommand command = adapter.CreateSelectAllCommand();
				global::App.Data4.DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), id, global::System.Data.DbType.Guid);
				adapter.DataAdapter.SelectCommand = command;
				global::DataSync.ItemsForBiddingDataSet dataSet = new global::DataSync.ItemsForBiddingDataSet();
				// Clearing the mappings and mapping source table StringTable.ui to StringTable.aJj
				// makes Fill put the rows into the mapped table; SaveDetailsInTransaction sets the
				// same mapping for its update.
				adapter.DataAdapter.TableMappings.Clear();
				adapter.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aJj());
				adapter.DataAdapter.Fill(dataSet);
				return dataSet.ListingTable;
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJK(), ex2);
			}
		}

		/// <summary>
		/// Saves the Modified rows of table's data set in a ReadCommitted transaction begun on the
		/// shared connection. When nothing is modified it returns before any transaction exists. On
		/// failure it rolls back and rethrows the exception unchanged; errors from
		/// SaveDetailsInTransaction arrive already wrapped as DataAccessException.
		/// </summary>
		public static void SaveDetails(global::DataSync.ItemsForBiddingDS.ListingDataTable table)
		{
			global::System.Data.IDbTransaction transaction = null;
			try
			{
				// The cast requires table to belong to an ItemsForBiddingDataSet; any other owner
				// throws before a transaction begins.
				if ((global::DataSync.ItemsForBiddingDataSet)((global::DataSync.ItemsForBiddingDataSet)table.DataSet).GetChanges(global::System.Data.DataRowState.Modified) == null)
				{
					return;
				}
				transaction = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
				SaveDetailsInTransaction(table, transaction);
				transaction.Commit();
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				if (transaction != null)
				{
					transaction.Rollback();
				}
				throw;
			}
		}

		/// <summary>
		/// Sends the Modified rows of table's data set through an adapter built on
		/// transaction.Connection, so the statements run on that transaction's connection. The
		/// command is given the transaction explicitly. When nothing is modified it returns without
		/// touching transaction, and it never commits or rolls back.
		/// </summary>
		public static void SaveDetailsInTransaction(global::DataSync.ItemsForBiddingDS.ListingDataTable table, global::System.Data.IDbTransaction transaction)
		{
			try
			{
				global::DataSync.ItemsForBiddingDataSet changes = (global::DataSync.ItemsForBiddingDataSet)((global::DataSync.ItemsForBiddingDataSet)table.DataSet).GetChanges(global::System.Data.DataRowState.Modified);
				if (changes == null)
				{
					return;
				}
				// Reached only with changes present; a null transaction fails here and surfaces as
				// DataAccessException.
				global::System.Data.IDbConnection connection = transaction.Connection;
				global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref connection);
				global::System.Data.IDbCommand command = adapter.CreateSelectDeptorsCommand();
				command.Transaction = transaction;
				adapter.DataAdapter.UpdateCommand = command;
				adapter.DataAdapter.TableMappings.Clear();
				adapter.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aJj());
				adapter.DataAdapter.Update(changes);
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJk(), ex2);
			}
		}

		/// <summary>
		/// Reads pairs from CreateSelectByIdCommand(id), taking column 0 as the Guid key and column
		/// 1 as the bool value. No rows give an empty dictionary. A repeated key makes
		/// Dictionary.Add throw, which surfaces as DataAccessException.
		/// </summary>
		public static global::System.Collections.Generic.Dictionary<global::System.Guid, bool> GetFlagsById(global::System.Guid id)
		{
			global::System.Collections.Generic.Dictionary<global::System.Guid, bool> dictionary = new global::System.Collections.Generic.Dictionary<global::System.Guid, bool>();
			try
			{
				global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				using (global::System.Data.IDbCommand idbCommand = adapter.CreateSelectByIdCommand(id))
				{
					using (global::System.Data.IDataReader dataReader = idbCommand.ExecuteReader())
					{
						while (dataReader.Read())
						{
							global::System.Guid key = dataReader.GetGuid(0);
							bool boolean = dataReader.GetBoolean(1);
							dictionary.Add(key, boolean);
						}
					}
				}
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJL(), ex2);
			}
			return dictionary;
		}

		/// <summary>
		/// Updates the flag for all ids in one ReadCommitted transaction on the shared connection,
		/// committed only after every batch has run. A null or empty ids does nothing and opens no
		/// transaction. On failure the transaction is rolled back and the exception is rethrown
		/// unchanged; exceptions from the batch method arrive already wrapped.
		/// </summary>
		public static void SetFlagForIds(global::System.Collections.Generic.IEnumerable<global::System.Guid> ids, bool flag)
		{
			// ids is enumerated several times (Any here, Any again in the batch method, then its
			// loop), so a lazy sequence is evaluated again each time.
			if (ids != null && global::System.Linq.Enumerable.Any<global::System.Guid>(ids))
			{
				global::System.Data.IDbTransaction transaction = null;
				try
				{
					transaction = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(global::System.Data.IsolationLevel.ReadCommitted);
					SetFlagForIdsInTransaction(ids, flag, transaction);
					transaction.Commit();
				}
				catch (global::System.Exception ex)
				{
					global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
					if (transaction != null)
					{
						transaction.Rollback();
					}
					throw;
				}
			}
		}

		/// <summary>
		/// Sends ids in batches of 20 through CreateUpdatePinnedFileCommand(flag, batch), each
		/// command enlisted in transaction, plus a final smaller batch for the rest. For example,
		/// 45 ids run as batches of 20, 20 and 5, which is three commands. The method never commits
		/// or rolls back; transaction must be non-null whenever ids has items.
		/// </summary>
		public static void SetFlagForIdsInTransaction(global::System.Collections.Generic.IEnumerable<global::System.Guid> ids, bool flag, global::System.Data.IDbTransaction transaction)
		{
			global::System.Data.IDbConnection connection;
			global::App.Data.DebtDataAccess adapter;
			global::System.Collections.Generic.List<global::System.Guid> list;
			if (ids != null && global::System.Linq.Enumerable.Any<global::System.Guid>(ids))
			{
				try
				{
					connection = transaction.Connection;
					adapter = new global::App.Data.DebtDataAccess(ref connection);
					list = new global::System.Collections.Generic.List<global::System.Guid>();
					using (global::System.Collections.Generic.IEnumerator<global::System.Guid> enumerator = ids.GetEnumerator())
					{
						while (enumerator.MoveNext())
						{
							global::System.Guid item = enumerator.Current;
							list.Add(item);
							// A batch is sent as soon as it holds 20 ids, then the same list is
							// cleared and refilled.
							if (list.Count == 20)
							{
								global::System.Data.IDbCommand idbCommand = adapter.CreateUpdatePinnedFileCommand(flag, list);
								idbCommand.Transaction = transaction;
								idbCommand.ExecuteNonQuery();
								list.Clear();
							}
						}
					}
					// Sends the leftover ids, between 1 and 19 of them, that did not fill a whole
					// batch.
					if (list.Count > 0)
					{
						global::System.Data.IDbCommand idbCommand2 = adapter.CreateUpdatePinnedFileCommand(flag, list);
						idbCommand2.Transaction = transaction;
						idbCommand2.ExecuteNonQuery();
					}
				}
				catch (global::System.Exception ex)
				{
					global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
					global::System.Exception ex2 = ex;
					throw new global::DataSync.DataAccessException(StringTable.aJl(), ex2);
				}
			}
		}

		/// <summary>
		/// Fills a new ItemsForBiddingDataSet from CreateSelectDebtDetailCommand(id), mapping
		/// source table StringTable.ui to StringTable.aJM, and returns the whole data set.
		/// FetchDetailsTable, by contrast, maps to StringTable.aJj and returns a single table.
		/// </summary>
		public static global::DataSync.ItemsForBiddingDS FetchMappedById(global::System.Guid id)
		{
			try
			{
				global::App.Data.DebtDataAccess adapter = new global::App.Data.DebtDataAccess(ref global::App.Data4.DbConnectionManager.Connection);
				adapter.DataAdapter.TableMappings.Clear();
				adapter.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aJM());
				adapter.DataAdapter.SelectCommand = adapter.CreateSelectDebtDetailCommand(id);
				global::DataSync.ItemsForBiddingDataSet dataSet = new global::DataSync.ItemsForBiddingDataSet();
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJm(), ex2);
			}
		}

		/// <summary>
		/// Returns Balance minus Interest, Ceiling and Limit, each skipped when null, by the same
		/// rule ToXmlNode uses, but subtracted in decimal and converted back to double at the end.
		/// For example, Balance 0.3 and Interest 0.1 give 0.2 here, while 0.3 - 0.1 in double is
		/// 0.19999999999999998. new decimal(double) throws OverflowException for NaN or values
		/// beyond decimal range.
		/// </summary>
		public static double ComputeNetAmount(global::CreditorRegistry.DebtorsDataSet.DebtorsRow row)
		{
			decimal net = new decimal(row.Balance);
			if (!row.IsInterestNull())
			{
				net = decimal.Subtract(net, new decimal(row.Interest));
			}
			if (!row.IsCeilingNull())
			{
				net = decimal.Subtract(net, new decimal(row.Ceiling));
			}
			if (!row.IsLimitNull())
			{
				net = decimal.Subtract(net, new decimal(row.Limit));
			}
			return global::System.Convert.ToDouble(net);
		}

		/// <summary>
		/// Loads the row for aa.m within ac, adds the difference aa.Fee minus ab to it and saves it
		/// through UpdateModified in the same ac. When aa.N is true the difference goes to both
		/// Interest and Rate, otherwise to Ceiling; for example, Fee 30 and ab 12 add 18. If no row
		/// exists for aa.m, nothing changes. With ac null, UpdateModified commits on its own.
		/// DataAccessException from either call is wrapped once more.
		/// </summary>
		public static void ApplyAmountAdjustment(global::DataSync.AccountDataSet.TransactionRow aa, decimal ab, global::System.Data.IDbTransaction ac)
		{
			try
			{
				global::CreditorRegistry.DebtorsDataSet o = global::DataAccess.OrderDataAccess.FetchByIdInTransaction(aa.m, ac);
				if (global::System.Linq.Enumerable.Any<global::CreditorRegistry.DebtorsDataSet.DebtorsRow>(o.Debtors))
				{
					global::CreditorRegistry.DebtorsDataSet.DebtorsRow euf = o.Debtors[0];
					decimal d = decimal.Subtract(aa.Fee, ab);
					if (aa.N)
					{
						global::CreditorRegistry.DebtorsDataSet.DebtorsRow euf2 = euf;
						euf2.Interest += Convert.ToDouble(d);
						global::CreditorRegistry.DebtorsDataSet.DebtorsRow euf3 = euf;
						euf3.Rate += Convert.ToDouble(d);
					}
					else
					{
						global::CreditorRegistry.DebtorsDataSet.DebtorsRow euf4 = euf;
						euf4.Ceiling += Convert.ToDouble(d);
					}
					global::DataAccess.OrderDataAccess.UpdateModified(o, ac);
				}
			}
			catch (global::System.Exception ex)
			{
				global::Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				global::System.Exception ex2 = ex;
				throw new global::DataSync.DataAccessException(StringTable.aJN(), ex2);
			}
		}

		/// <summary>
		/// Shared log4net logger; FetchByIdInTransaction writes a warning through it on every call.
		/// </summary>
		private static global::log4net.ILog Log = global::AmaCore.LogFactory.A();
	}
}
