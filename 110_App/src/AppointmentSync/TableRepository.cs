/*
 * Reads, writes, copies and deletes change rows for a file Guid through a DataTableAdapter on the
 * shared DbConnectionManager.Connection. Each method builds its own adapter, and the writing
 * methods wrap their commands in a ReadCommitted transaction that they commit or roll back
 * themselves. The one exception is SaveAdded when the caller passes a transaction in. Any failure
 * is rethrown as a DataAccessException with a StringTable message. The row helpers edit rows in
 * memory only, so the caller must persist them afterwards. DuplicateRecords combines LoadRecords
 * and NewRow with an insert-only save.
 */
using System;
using System.Collections;
using System.Data;
using System.Windows.Forms;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using AmaCore;
using App.Data2;
using App.Data4;
using App.Resources;
using DataSync;

namespace AppointmentSync
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class TableRepository
	{
		/// <summary>
		/// Shared logger; LoadRecordsWithLog is the only method here that writes to it.
		/// </summary>
		static ILog log = LogFactory.GetLogger();

		public TableRepository()
		{
		}

		/// <summary>
		/// Creates a row with a fresh Guid key but does not add it to the table, so the caller must
		/// add it, as DuplicateRecords does with AddChangeRow.
		/// </summary>
		public static ChangeTracker.ChangeSet.ChangeRow NewRow(ChangeTracker.ChangeSet Data)
		{
			ChangeTracker.ChangeSet.ChangeRow _one = Data.Records.NewChangeRow();

			_one.Key = Guid.NewGuid();

			return _one;

		}

		/// <summary>
		/// Only the InsertCommand is enlisted, so only rows in the Added state are saved. If a
		/// transaction is passed in, the caller owns it: this method neither commits it nor rolls
		/// it back, even on failure.
		/// </summary>
		public static void SaveAdded(ChangeTracker.ChangeSet Data, System.Data.IDbTransaction EFRSB_Transaction = null)
		{
			DataTableAdapter t = new DataTableAdapter(ref DbConnectionManager.Connection);
			try
			{
				if ((EFRSB_Transaction == null))
				{

					t.Transaction = t.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				}
				else
				{
					t.Transaction = EFRSB_Transaction;
				}

				t.DataAdapter.InsertCommand.Transaction = t.Transaction;


				DbAdapterHelper.UpdateTable(t.DataAdapter, Data.Records.GetChanges(DataRowState.Added));

				if ((EFRSB_Transaction == null))
				{
					t.Transaction.Commit();
				}
			}
			catch (Exception ex)
			{
				if ((EFRSB_Transaction == null))
				{
					t.Transaction?.Rollback();
				}

				throw new DataAccessException(StringTable.InsertRecordsFailed(), ex);
			}
		}


		/// <summary>
		/// Sends every pending insert, update and delete in Data in one transaction, so if any
		/// command fails, none of the changes are kept.
		/// </summary>
		public static void SaveChanges(ChangeTracker.ChangeSet Data)
		{
			DataTableAdapter t = null;
			try
			{
				t = new DataTableAdapter(ref DbConnectionManager.Connection);
				t.Transaction = t.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

				t.DataAdapter.UpdateCommand.Transaction = t.Transaction;
				t.DataAdapter.InsertCommand.Transaction = t.Transaction;
				t.DataAdapter.DeleteCommand.Transaction = t.Transaction;

				t.DataAdapter.Update(Data);

				t.Transaction.Commit();
			}
			catch (Exception ex)
			{
				t.Transaction.Rollback();


				throw new DataAccessException(StringTable.UpdateRecordsFailed(), ex);
			}
		}

		/// <summary>
		/// Does the same work as SaveChanges, but returns the number of rows that the adapter's
		/// Update reports as affected.
		/// </summary>
		public static int UpdateCount(ChangeTracker.ChangeSet Data)
		{
			DataTableAdapter adapter = null;


			try
			{
				adapter = new DataTableAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);


				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;


				int output = adapter.DataAdapter.Update(Data);

				adapter.Transaction.Commit();

				return output;
			}
			catch (Exception ex)
			{
				adapter.Transaction.Rollback();

				throw new DataAccessException(StringTable.UpdateRecordsFailed(), ex);
			}


		}


		public static ChangeTracker.ChangeSet LoadRecords(Guid File_Guid)
		{
			try
			{
				DataTableAdapter t = new DataTableAdapter(ref DbConnectionManager.Connection);

				ChangeTracker.ChangeSet output = new ChangeTracker.ChangeSet();

				// SecondaryCommand acts as the query here, and its id parameter is bound to the
				// file Guid before Fill.
				t.DataAdapter.SelectCommand = t.SecondaryCommand;
				DbAdapterHelper.AddValueParameter(t.DataAdapter.SelectCommand, StringTable.RecordIdParameter(), RecordHelper.ToDbValue(File_Guid));
				t.DataAdapter.Fill(output);

				return output;

			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadRecordsFailed(), ex);
			}


		}

		public static ChangeTracker.ChangeSet LoadRecordsWithLog(Guid File_Guid)
		{
			// The warning includes the class name, so each call to this loader can be traced in
			// the log.
			log.WarnFormat(StringTable.TypeCallWarning(), typeof(TableRepository).Name);

			try
			{
				DataTableAdapter t = new DataTableAdapter(ref DbConnectionManager.Connection);

				ChangeTracker.ChangeSet output = new ChangeTracker.ChangeSet();

				t.DataAdapter.SelectCommand = ((AdapterBase)t).SelectCommand;
				DbAdapterHelper.AddValueParameter(t.DataAdapter.SelectCommand, StringTable.SelectIdParameter(), RecordHelper.ToDbValue(File_Guid));
				t.DataAdapter.Fill(output);

				return output;

			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadRecordsError(), ex);
			}


		}

		public static ChangeTracker.ChangeSet LoadRecordsAlternate(Guid File_Guid)
		{
			try
			{
				DataTableAdapter t = new DataTableAdapter(ref DbConnectionManager.Connection);

				ChangeTracker.ChangeSet output = new ChangeTracker.ChangeSet();

				// InsertCommand is used as the select command for this load, with the LocalText649
				// parameter bound to the file Guid.
				t.DataAdapter.SelectCommand = t.InsertCommand;
				DbAdapterHelper.AddValueParameter(t.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(File_Guid));
				t.DataAdapter.Fill(output);

				return output;

			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadRecordsError(), ex);
			}


		}

		public static ChangeTracker.ChangeSet LoadRecordsByProvider(Guid File_Guid)
		{
			try
			{
				DataTableAdapter t = new DataTableAdapter(ref DbConnectionManager.Connection);

				ChangeTracker.ChangeSet output = new ChangeTracker.ChangeSet();


				// The query depends on the provider: OleDb connections use UpdateCommand, and all
				// others use DeleteCommand.
				if ((DbConnectionManager.GetConnectionKind(t.Connection) == DbConnectionManager.ConnectionKind.OleDb))
				{
					t.DataAdapter.SelectCommand = t.UpdateCommand;
				}else
				{
					t.DataAdapter.SelectCommand = t.DeleteCommand;
				}
				
				DbAdapterHelper.AddValueParameter(t.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(File_Guid));
				t.DataAdapter.Fill(output);

				return output;

			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadRecordsError(), ex);
			}


		}



		public static int DeleteRecord(Guid File_Guid)
		{
			DataTableAdapter adapter = null;

			try
			{

				adapter = new DataTableAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

				((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;


				// Sets Value on the first delete parameter by a late-bound property set, whose
				// property name comes from StringTable, to the file Guid.
				Interaction.CallByName(((IList)((AdapterBase)adapter).DeleteCommand.Parameters)[0], StringTable.ParameterValueProperty(), CallType.Set, RecordHelper.ToDbValue(File_Guid));


				// Returns the number of deleted rows, which is 0 when no row matched the Guid.
				int output = ((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();

				adapter.Transaction.Commit();

				return output;
			}
			catch (Exception ex)
			{
				adapter.Transaction.Rollback();

				throw new DataAccessException(StringTable.DeleteRecordsFailed(), ex);
			}
		}



		/// <summary>
		/// Rows are taken by position in File.Records, so a bad index is also wrapped in
		/// DataAccessException. Nothing is copied when SourceNo equals TargetNo.
		/// </summary>
		public static void CopyRowValues(ChangeTracker.ChangeSet File, int SourceNo, int TargetNo)
		{

			ChangeTracker.ChangeSet.ChangeRow _source = null;
			ChangeTracker.ChangeSet.ChangeRow _target = null;

			try
			{
				var loopTo = File.Records;

				_source = loopTo[SourceNo];
				_target = loopTo[TargetNo];

				// 采用循环语句从SourceNo复制所有的列到TargetNo,主键列及序列列不能复制
				if ((SourceNo != TargetNo))
				{

					foreach (DataColumn column in loopTo.Columns)
					{
						// Captions are compared case-sensitively; a column is skipped only when
						// its caption matches the key or sequence column exactly.
						if (Operators.CompareString(column.Caption, loopTo.KeyColumn.Caption, false) != 0 && Operators.CompareString(column.Caption, loopTo.SequenceColumn.Caption, false) != 0)
						{
							_target[column] = _source[column];
						}
					}
				}


			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.CopyRowFailed(), ex);
			}
		}


		/// <summary>
		/// Fills row No with the mean of its neighbours at No-1 and No+1. For example, 10 and 20
		/// give 15. The row must have a row on each side; No = 0 gives index -1, which is wrapped
		/// in DataAccessException.
		/// </summary>
		public static void InterpolateRow(ChangeTracker.ChangeSet File, int No)
		{
			ChangeTracker.ChangeSet.ChangeRow _File_Source_1st = null;
			ChangeTracker.ChangeSet.ChangeRow _File_Source_2nd = null;
			ChangeTracker.ChangeSet.ChangeRow _File_Source_Temp = null;

			try
			{
				var loopTo = File.Records;

				_File_Source_1st = loopTo[checked(No - 1)];
				_File_Source_2nd = loopTo[checked(No + 1)];
				_File_Source_Temp = loopTo[No];

				foreach (DataColumn column in loopTo.Columns)
				{
					// Key, target and sequence columns are left unchanged. So is any column where
					// either neighbour holds DBNull.
					if (Operators.CompareString(column.Caption, loopTo.KeyColumn.Caption, false) != 0 && Operators.CompareString(column.Caption, loopTo.TargetColumn.Caption, false) != 0 && Operators.CompareString(column.Caption, loopTo.SequenceColumn.Caption, false) != 0 && _File_Source_1st[column] != DBNull.Value & _File_Source_2nd[column] != DBNull.Value)
					{
						// Values that cannot be converted to double throw here, and the catch
						// wraps the error.
						_File_Source_Temp[column] = 0.5 * (Conversions.ToDouble(_File_Source_1st[column]) + Conversions.ToDouble(_File_Source_2nd[column]));
					}
				}
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.InterpolateRowFailed(), ex);
			}
		}


		public static void DuplicateRecords(Guid Source, Guid Target)
		{

			// The source is loaded outside the try, so a load failure surfaces as LoadRecords' own
			// DataAccessException.
			ChangeTracker.ChangeSet _sSource = LoadRecords(Source);

			ChangeTracker.ChangeSet _sTarget = new ChangeTracker.ChangeSet();

			foreach (ChangeTracker.ChangeSet.ChangeRow one in _sSource.Records)
			{
				ChangeTracker.ChangeSet.ChangeRow _one = NewRow(_sTarget);

				// Copying ItemArray overwrites the key that NewRow set, so the next line must
				// assign a new key, or the copy would repeat the source key.
				_one.ItemArray = one.ItemArray;

				_one.Key = Guid.NewGuid();
				// Moves the copied row to the target file.
				_one.Target = Target;

				_sTarget.Records.AddChangeRow(_one);
			}


			IDbTransaction transaction = null;


			try
			{
				DataTableAdapter t = new DataTableAdapter(ref DbConnectionManager.Connection);

				// The transaction is begun on the shared connection, and only the InsertCommand is
				// enlisted, because the new rows are only inserted.
				transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				((AdapterBase)t).InsertCommand.Transaction = transaction;


				DbAdapterHelper.UpdateTable(t.DataAdapter, _sTarget.Records.GetChanges(DataRowState.Added));

				transaction.Commit();
			}
			catch (Exception ex)
			{
				transaction.Rollback();

				throw new DataAccessException(StringTable.DuplicateRecordsFailed(), ex);
			}
		}

	}

}
