/*
 * Static helpers over an ItemGroupAdapter that load, look up, insert, rename, delete and
 * batch-save group rows in AccountDataSet.Groups on the shared DbConnectionManager.Connection.
 * Loads point the adapter's DataAdapter.SelectCommand at one of its prepared commands and fill a
 * new data set. InsertRecord and UpdateRecordName set parameter values by late binding and execute
 * their command directly, with no transaction set. FindOrCreateRecord searches a caller's data set
 * by name and calls InsertRecord only when nothing matches. DeleteRecord and SaveRecordChanges run
 * in a ReadCommitted transaction, and SaveRecordChanges joins a caller's transaction when one is
 * passed.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using App.Data2;
using log4net;
using AmaCore;
using App.Resources;
using DataSync;
using App.Data4;

namespace AppointmentSync
{
    [ComVisible(true)]
    public class RecordRepository
    {
        public const string ActionInsert = "I";

        public const string ActionEdit = "E";

        public const string ActionDelete = "D";

        public const string ActionPost = "P";

        public const string ActionGet = "G";

        private static ILog Log;

        /// <summary>
        /// Parsed once in the static constructor. Text that is not a valid Guid throws
        /// FormatException there, which surfaces as a TypeInitializationException the first time
        /// the class is used.
        /// </summary>
        public static Guid RootAccountId;

        static RecordRepository()
        {
            RecordRepository.Log = LogFactory.GetLogger();
            RecordRepository.RootAccountId = new Guid(StringTable.RootAccountIdText());
        }

        /// <summary>
        /// Loads the group with this id into a new data set. An unknown id leaves Groups empty
        /// rather than throwing.
        /// </summary>
        public static AccountDataSet LoadRecordById(Guid recordId)
        {
            ItemGroupAdapter adapter = new ItemGroupAdapter(ref DbConnectionManager.Connection);
            AccountDataSet dataSet;
            try
            {
                dataSet = new AccountDataSet();
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ItemIdParameter(), RecordHelper.ToDbValue(recordId));
                adapter.DataAdapter.Fill(dataSet);
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.LoadRecordError(), error);
            }
            return dataSet;
        }

        /// <summary>
        /// Looks up a group by exact, case-sensitive name in the caller's data set, returning the
        /// first match, so "Sales" does not match "sales". When nothing matches, the group is
        /// inserted into the database at once through InsertRecord. The returned row is then built
        /// with that id and the default description.
        /// </summary>
        public static AccountDataSet.GroupRow FindOrCreateRecord(string name, AccountDataSet dataSet)
        {
            AccountDataSet.GroupRow result;
            try
            {
                AccountDataSet.GroupRow row;
                if ((row = Enumerable.FirstOrDefault(dataSet.Groups.Where((AccountDataSet.GroupRow candidate) => Operators.CompareString(candidate.GroupName, name, false) == 0))) == null)
                {
                    // The new row is not added to dataSet.Groups, so a second call with the same
                    // name in the same data set inserts again unless the caller adds the row.
                    row = dataSet.Groups.NewGroupRow();
                    Guid id = InsertRecord(name, StringTable.DefaultGroupDescription());
                    row.GroupId = id;
                    row.GroupName = name;
                    row.Description = StringTable.DefaultGroupDescription();
                }
                result = row;
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.FindOrCreateRecordError(), error);
            }
            return result;
        }

        /// <summary>
        /// Returns the name of the first group with this id, or an empty string when none is found.
        /// </summary>
        public static string GetNameById(Guid recordId, IDbTransaction transaction=null)
        {
            ItemGroupAdapter adapter = new ItemGroupAdapter(ref DbConnectionManager.Connection);
            AccountDataSet dataSet;
            try
            {
                dataSet = new AccountDataSet();
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                if (transaction != null)
                {
                    adapter.DataAdapter.SelectCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ItemIdParameter(), RecordHelper.ToDbValue(recordId));
                adapter.DataAdapter.Fill(dataSet);
                if (dataSet.Groups.Count > 0)
                {
                    return dataSet.Groups[0].GroupName;
                }
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.LoadRecordError(), error);
            }
            return string.Empty;
        }

        /// <summary>
        /// Loads groups matching a code through the adapter's SelectCommand. The code itself is
        /// placed between the prefix and suffix of the error message.
        /// </summary>
        public static AccountDataSet LoadByCode(string code)
        {
            ItemGroupAdapter adapter = new ItemGroupAdapter(ref DbConnectionManager.Connection);
            AccountDataSet dataSet;
            try
            {
                dataSet = new AccountDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CodeParameter(), RecordHelper.ToDbValue(code));
                adapter.DataAdapter.Fill(dataSet);
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.LoadByCodeErrorPrefix() + code + StringTable.ErrorSuffix(), error);
            }
            return dataSet;
        }

        /// <summary>
        /// Same lookup as LoadByCode but uses the adapter's InsertCommand as the select. It reports
        /// the same error message.
        /// </summary>
        public static AccountDataSet LoadByAltKey(string code)
        {
            ItemGroupAdapter adapter = new ItemGroupAdapter(ref DbConnectionManager.Connection);
            AccountDataSet dataSet;
            try
            {
                dataSet = new AccountDataSet();
                adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CodeParameter(), RecordHelper.ToDbValue(code));
                adapter.DataAdapter.Fill(dataSet);
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.LoadByCodeErrorPrefix() + code + StringTable.ErrorSuffix(), error);
            }
            return dataSet;
        }

        /// <summary>
        /// Inserts a group with an id generated here and returns that id only after the insert has
        /// executed.
        /// </summary>
        public static Guid InsertRecord(string name, string description)
        {
            ItemGroupAdapter adapter = new ItemGroupAdapter(ref DbConnectionManager.Connection);
            Guid result;
            try
            {
                Guid value = Guid.NewGuid();
                // Each parameter's property named by ValuePropertyName is set through late binding
                // at run time. A property missing at run time raises an exception that is wrapped
                // below.
                Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(adapter.DataAdapter.InsertCommand.Parameters[StringTable.ItemIdParameter()], null, StringTable.ValuePropertyName(), new object[]
                {
                    value
                }, null, null, false, true);
                Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(adapter.DataAdapter.InsertCommand.Parameters[StringTable.NameParameter()], null, StringTable.ValuePropertyName(), new object[]
                {
                    name
                }, null, null, false, true);
                // The description goes into the parameter named by CodeParameter.
                Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(adapter.DataAdapter.InsertCommand.Parameters[StringTable.CodeParameter()], null, StringTable.ValuePropertyName(), new object[]
                {
                    description
                }, null, null, false, true);
                // No transaction is attached, so the insert runs on its own.
                adapter.DataAdapter.InsertCommand.ExecuteNonQuery();
                result = value;
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.SaveRecordError(), error);
            }
            return result;
        }

        /// <summary>
        /// Fills every group that the adapter's SecondaryCommand returns. No parameters are added.
        /// </summary>
        public static AccountDataSet LoadAllRecords()
        {
            ItemGroupAdapter adapter = new ItemGroupAdapter(ref DbConnectionManager.Connection);
            AccountDataSet dataSet;
            try
            {
                dataSet = new AccountDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                adapter.DataAdapter.Fill(dataSet);
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.LoadRecordsError(), error);
            }
            return dataSet;
        }

        /// <summary>
        /// Sets a new name for one group through the adapter's UpdateCommand using late-bound
        /// parameter values.
        /// </summary>
        public static void UpdateRecordName(Guid recordId, string name)
        {
            ItemGroupAdapter adapter = new ItemGroupAdapter(ref DbConnectionManager.Connection);
            try
            {
                Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(adapter.DataAdapter.UpdateCommand.Parameters[StringTable.NameParameter()], null, StringTable.ValuePropertyName(), new object[]
                {
                    name
                }, null, null, false, true);
                Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateSetComplex(adapter.DataAdapter.UpdateCommand.Parameters[StringTable.ItemIdParameter()], null, StringTable.ValuePropertyName(), new object[]
                {
                    recordId
                }, null, null, false, true);
                // The affected-row count is ignored, so an id with no matching group raises no
                // error.
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                throw new DataAccessException(StringTable.SaveRecordError(), error);
            }
        }

        /// <summary>
        /// Deletes one group inside a transaction opened and committed here, and rolls that
        /// transaction back on failure.
        /// </summary>
        public static void DeleteRecord(Guid recordId)
        {
            ItemGroupAdapter adapter = new ItemGroupAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.ItemIdParameter(), RecordHelper.ToDbValue(recordId));
                ((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.DeleteRecordError(), error);
            }
        }

        /// <summary>
        /// Applies the Groups table's pending changes as Added, then Modified, then Deleted, each
        /// as a GetChanges copy passed to UpdateTable. It uses the caller's transaction when given,
        /// otherwise one opened and committed here. On failure, only a transaction opened here is
        /// rolled back.
        /// </summary>
        public static void SaveRecordChanges(AccountDataSet dataSet, IDbTransaction transaction=null)
        {
            ItemGroupAdapter adapter = new ItemGroupAdapter(ref DbConnectionManager.Connection);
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
                if (dataSet.Groups.GetChanges(DataRowState.Added) != null)
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.Groups.GetChanges(DataRowState.Added));
                }
                if (dataSet.Groups.GetChanges(DataRowState.Modified) != null)
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.Groups.GetChanges(DataRowState.Modified));
                }
                if (dataSet.Groups.GetChanges(DataRowState.Deleted) != null)
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.Groups.GetChanges(DataRowState.Deleted));
                }
                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception caught)
            {
                ProjectData.SetProjectError(caught);
                Exception error = caught;
                if (transaction == null)
                {
                    adapter.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.SaveRecordsError(), error);
            }
        }
    }
}
