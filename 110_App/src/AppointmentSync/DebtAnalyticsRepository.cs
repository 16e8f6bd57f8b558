/*
 * Loads and saves link rows of a DataExchangeSet through an AcceptStatusAdapter. Each load and
 * save method wraps its failures in a DataAccessException, using a message from StringTable.
 * LoadAll and UpdateFlag work on the shared DbConnectionManager.Connection. LoadByGuid and
 * SaveUpdate take an optional connection and transaction, resolve the connection to use through
 * RecordHelper.ResolveConnection, and attach the transaction to their command. SaveUpdate writes
 * the row's two flags together with one status byte that GetStatusKind derives from them.
 */
using System;
using System.Data;
using App.Data2;
using App.Data4;
using App.Resources;
using DataSync;
using log4net;

namespace AppointmentSync
{
    /// <summary>
    /// Содержит интерфейс опреаций загрузки и сохранения данных анализа задолжонности
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class DebtAnalyticsRepository
    {
        /// <summary>
        /// Values of the status byte written by SaveUpdate; GetStatusKind chooses among NoneKind,
        /// FirstKind and BothKind.
        /// </summary>
        public const byte NoneKind = 0;
        public const byte FirstKind = 1;
        public const byte SecondKind = 2;
        public const byte BothKind = 3;

        protected static readonly ILog Log = LogManager.GetLogger(typeof(DebtAnalyticsRepository));

        public static DataExchangeSet.LinkRow GetFirstEntry(DataExchangeSet dataSet)
        {
            return dataSet.Links.GetFirstRow();
        }

        public static DataExchangeSet LoadAll()
        {
            try
            {
                AcceptStatusAdapter adapter = new AcceptStatusAdapter(ref DbConnectionManager.Connection);
                DataExchangeSet data = new DataExchangeSet();
                // The adapter's SecondaryCommand is assigned as the select command, so Fill runs
                // that command and loads its whole result into a new dataset.
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                adapter.DataAdapter.Fill(data);
                return data;
            }
            catch (Exception ex)
            {
                // The database exception is kept as the inner exception, so callers catch one
                // exception type and still have the cause attached.
                throw new DataAccessException(StringTable.AcceptStatusLoadAllError(), ex);
            }
        }

        public static DataExchangeSet LoadByGuid(Guid id, IDbConnection connection = null, IDbTransaction transaction = null)
        {
            // The connection used is whatever RecordHelper.ResolveConnection returns for the two
            // optional arguments; it is then passed by ref into the adapter.
            IDbConnection activeConnection = RecordHelper.ResolveConnection(connection, transaction);
            try
            {
                AcceptStatusAdapter adapter = new AcceptStatusAdapter(ref activeConnection);
                DataExchangeSet data = new DataExchangeSet();
                // The select command is disposed when this block ends, after Fill has run.
                using (((AdapterBase)adapter).SelectCommand)
                {
                    adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                    // The id is bound under the parameter name from StringTable.CachedString746
                    // after conversion by RecordHelper.ToDbValue; SaveUpdate and UpdateFlag use
                    // the same name for their key parameter.
                    DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(id));
                    // A command on a connection with an open transaction has to be enlisted in
                    // that transaction; a null value leaves the command outside any transaction.
                    adapter.DataAdapter.SelectCommand.Transaction = transaction;
                    adapter.DataAdapter.Fill(data);
                }

                return data;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.AcceptStatusLoadError(), ex);
            }
        }

        public static void SaveUpdate(DataExchangeSet.LinkRow row, IDbConnection connection = null, IDbTransaction transaction = null)
        {
            IDbConnection activeConnection = RecordHelper.ResolveConnection(connection, transaction);
            try
            {
                // A new adapter is created only to obtain a command. The command gets parameters
                // for both flags, the derived status kind and the link id, runs once through
                // ExecuteNonQuery, and is disposed by the using block.
                IDbCommand command = new AcceptStatusAdapter(ref activeConnection).SelectCommand;
                using (command)
                {
                    DbAdapterHelper.AddValueParameter(command, StringTable.EnabledParameterName(), RecordHelper.ToDbValue(row.IsEnabled));
                    DbAdapterHelper.AddValueParameter(command, StringTable.PinnedParameterName(), RecordHelper.ToDbValue(row.IsPinned));
                    // The status kind is bound with an explicit Byte type, while the two flags go
                    // through RecordHelper.ToDbValue.
                    DbAdapterHelper.AddParameter(command, StringTable.StatusKindParameterName(), GetStatusKind(row), DbType.Byte);
                    DbAdapterHelper.AddValueParameter(command, StringTable.CachedString746(), RecordHelper.ToDbValue(row.LinkId));
                    command.Transaction = transaction;
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.AcceptStatusSaveError(), ex);
            }
        }

        /// <summary>
        /// Combines the two flags into one byte: enabled and pinned gives BothKind (3), and enabled
        /// alone gives FirstKind (1). Every other case gives NoneKind (0), including a row that is
        /// pinned but not enabled.
        /// </summary>
        private static byte GetStatusKind(DataExchangeSet.LinkRow row)
        {
            byte kind;
            if (row.IsEnabled && row.IsPinned)
            {
                kind = BothKind;
            }
            else if (row.IsEnabled)
            {
                kind = FirstKind;
            }
            else
            {
                kind = NoneKind;
            }

            return kind;
        }

        /// <summary>
        /// Sets the enabled flag of one record by id on the shared connection, using the adapter's
        /// accept-status command. Unlike SaveUpdate, it takes no transaction and binds its values
        /// with explicit Boolean and Guid types.
        /// </summary>
        public static void UpdateFlag(Guid id, bool flag)
        {
            try
            {
                AcceptStatusAdapter adapter = new AcceptStatusAdapter(ref DbConnectionManager.Connection);
                IDbCommand cmd = adapter.CreateAcceptStatusCommand();
                DbAdapterHelper.AddParameter(cmd, StringTable.EnabledParameterName(), flag, DbType.Boolean);
                DbAdapterHelper.AddParameter(cmd, StringTable.CachedString746(), id, DbType.Guid);
                cmd.ExecuteNonQuery();
            }
            catch (Exception e)
            {
                throw new DataAccessException(StringTable.AcceptStatusFlagError(), e);
            }
        }

        /// <summary>
        /// Members are powers of two, so values can be combined with | and tested with HasFlag;
        /// None is zero.
        /// </summary>
        [Flags]
        public enum StatusFlags : int
        {
            None = 0,
            Primary = 1,
            Secondary = 2,
            Tertiary = 4,
        }

        /// <summary>
        /// Uses the same bit layout as StatusFlags but is a separate type, so values of the two
        /// cannot be mixed without a cast.
        /// </summary>
        [Flags]
        public enum ActionFlags : int
        {
            None = 0,
            Primary = 1,
            Secondary = 2,
            Tertiary = 4,
        }
    }
}
