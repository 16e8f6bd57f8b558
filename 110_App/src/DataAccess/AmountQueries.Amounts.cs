/*
 * Static data-access helpers for a creditor registry data set: query methods that return amounts,
 * counts, ids or filled data sets, a save path, and two code-mapping functions. Most query methods
 * build a ChildAdapter on the shared DbConnectionManager.Connection, set one of its select
 * commands, bind parameters named from StringTable, run ExecuteScalar or Fill, map DBNull to zero,
 * and wrap any error in DataAccessException with the original as inner exception. The total
 * methods add a second method's result to their own scalar. The two count-by-key methods instead
 * open their own connection from configuration. Saving enlists every adapter in one transaction,
 * inserts the master record, saves each registry row, writes added rows and runs the links command
 * before committing a transaction it began itself.
 */
namespace DataAccess
{
    using System;
    using System.Data;
    using GARTARO.DBHelpers;
    using App.Data;
    using App.Data2;
    using App.Data4;
    using App.Reporting;
    using App.Resources;
    using CreditorRegistry;
    using DataSync;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using Reporting;

    public partial class AmountQueries
    {
        /// <summary>
        /// Returns the scalar that the adapter's two-key select yields for ownerId and secondId, or
        /// 0.0 when the database returns DBNull.
        /// </summary>
        public static double GetAmountByTwoKeys(Guid ownerId, Guid secondId)
        {
            // The adapter is built before the try, so a failure here reaches the caller unwrapped;
            // every later failure becomes a DataAccessException carrying the original as inner
            // exception.
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectAmountByKeysCommand();
                // Parameter names come from StringTable, and each value passes through
                // RecordHelper.ToDbValue before it is bound.
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.SecondKeyParameter(), RecordHelper.ToDbValue(secondId));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                // DBNull maps to 0.0; any other scalar goes through Visual Basic conversion, so a
                // decimal or numeric string result also yields a double.
                return Information.IsDBNull(result) ? 0.0 : Conversions.ToDouble(result);
            }
            catch (Exception ex)
            {
                // Records the exception in the Visual Basic runtime's Err state before it is
                // wrapped and rethrown.
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(StringTable.AmountByKeysError(), sourceException);
            }
        }

        /// <summary>
        /// Picks one of three select commands from the two subtype arguments, binds the same six
        /// parameters to whichever was chosen, and returns the scalar as a double, 0.0 for DBNull.
        /// </summary>
        public static double GetAmountForPeriodAndType(Guid ownerId, Guid secondId, byte type, DateTime date, byte subType, byte altSubType)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                // Stays 0 when neither subtype is positive, so the plain period command still
                // receives a subtype parameter, with value 0.
                byte selectedType = 0;
                // subType takes precedence: with subType 2 and altSubType 3 the subtype command
                // runs with 2; with subType 0 and altSubType 3 the alternate command runs with 3.
                if (subType > 0)
                {
                    adapter.DataAdapter.SelectCommand = adapter.SelectAmountBySubTypeCommand();
                    selectedType = subType;
                }
                else if (altSubType > 0)
                {
                    adapter.DataAdapter.SelectCommand = adapter.SelectAmountByAltSubTypeCommand();
                    selectedType = altSubType;
                }
                else
                {
                    adapter.DataAdapter.SelectCommand = adapter.SelectAmountForPeriodCommand();
                }

                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.SecondKeyParameter(), RecordHelper.ToDbValue(secondId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.TypeParameter(), RecordHelper.ToDbValue(type));
                // Both date bounds get the same value with the time stripped, so a call made with
                // 14:30 on a day binds midnight of that day as start and end alike.
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.StartDateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.EndDateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.SubTypeParameter(), RecordHelper.ToDbValue(selectedType));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                return Information.IsDBNull(result) ? 0.0 : Conversions.ToDouble(result);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(StringTable.AmountByKeysError(), sourceException);
            }
        }

        /// <summary>
        /// Adds the scalar of the day-total command to GetAmountForDay for the same owner, type and
        /// day; a DBNull from the first query counts as 0.0, so the sum is always a number.
        /// </summary>
        public static double GetTotalAmountForDay(Guid ownerId, byte type, DateTime date)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectTotalAmountForDayCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.TypeParameter(), RecordHelper.ToDbValue(type));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.StartDateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.EndDateParameter(), RecordHelper.ToDbValue(date.Date));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                double total = 0.0;
                if (!Information.IsDBNull(result))
                {
                    total = Conversions.ToDouble(result);
                }

                // GetAmountForDay opens its own adapter and wraps its own errors; a failure there
                // is caught below and wrapped a second time with this method's message.
                double extra = GetAmountForDay(ownerId, type, date);
                return total + extra;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                // The type byte fills the message's first placeholder, so type 3 puts 3 into the
                // text.
                throw new DataAccessException(string.Format(StringTable.TotalAmountForDayError(), type), sourceException);
            }
        }

        /// <summary>
        /// Single-query amount for one owner, type and day, used as the second term of
        /// GetTotalAmountForDay; 0.0 when the scalar is DBNull.
        /// </summary>
        public static double GetAmountForDay(Guid ownerId, byte type, DateTime date)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectAmountForDayCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.TypeParameter(), RecordHelper.ToDbValue(type));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.StartDateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.EndDateParameter(), RecordHelper.ToDbValue(date.Date));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                return Information.IsDBNull(result) ? 0.0 : Conversions.ToDouble(result);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(string.Format(StringTable.AmountForDayError(), type), sourceException);
            }
        }

        /// <summary>
        /// Same pattern as GetTotalAmountForDay without the type filter: its own scalar, DBNull
        /// counting as 0.0, plus GetAmountForDate for the day.
        /// </summary>
        public static double GetTotalAmountForDate(Guid ownerId, DateTime date)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectTotalAmountForDateCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.StartDateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.EndDateParameter(), RecordHelper.ToDbValue(date.Date));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                double total = 0.0;
                if (!Information.IsDBNull(result))
                {
                    total = Conversions.ToDouble(result);
                }

                // As in GetTotalAmountForDay, an error inside GetAmountForDate is already wrapped
                // and gets wrapped again by the catch below.
                double extra = GetAmountForDate(ownerId, date);
                return total + extra;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(StringTable.TotalAmountForDateError(), sourceException);
            }
        }

        /// <summary>
        /// Amount for one owner and day without a type, the second term of GetTotalAmountForDate;
        /// 0.0 for DBNull.
        /// </summary>
        public static double GetAmountForDate(Guid ownerId, DateTime date)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectAmountForDateCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.StartDateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.EndDateParameter(), RecordHelper.ToDbValue(date.Date));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                return Information.IsDBNull(result) ? 0.0 : Conversions.ToDouble(result);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(StringTable.AmountForDateError(), sourceException);
            }
        }

        /// <summary>
        /// Integer counterpart of the total methods: the command's count, DBNull as 0, plus
        /// GetCountByType for the same owner and type.
        /// </summary>
        public static int GetTotalCountByType(Guid ownerId, byte type)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectTotalCountByTypeCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.TypeParameter(), RecordHelper.ToDbValue(type));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                int total = 0;
                if (!Information.IsDBNull(result))
                {
                    total = Conversions.ToInteger(result);
                }

                int extra = GetCountByType(ownerId, type);
                // The checked block turns an Int32 overflow of the sum into an OverflowException,
                // which the catch wraps, instead of wrapping round to a negative count; 2147483647
                // plus 1 throws.
                checked
                {
                    return total + extra;
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(StringTable.TotalCountByTypeError(), sourceException);
            }
        }

        /// <summary>
        /// Count for owner and type, the second term of GetTotalCountByType; DBNull gives 0.
        /// </summary>
        public static int GetCountByType(Guid ownerId, byte type)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectCountByTypeCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.TypeParameter(), RecordHelper.ToDbValue(type));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                return Information.IsDBNull(result) ? 0 : Conversions.ToInteger(result);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(StringTable.CountByTypeError(), sourceException);
            }
        }

        /// <summary>
        /// Fills a new data set through the by-type select and returns it only on success; on
        /// failure the partly filled data set is dropped and the wrapped exception is thrown.
        /// </summary>
        public static CreditorRegistryDataSet LoadDataSetByType(Guid ownerId, byte type)
        {
            CreditorRegistryDataSet data = new CreditorRegistryDataSet();
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectByTypeCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.TypeParameter(), RecordHelper.ToDbValue(type));
                // Fill loads whatever rows the command returns; when there are none the data set
                // comes back with empty tables rather than null.
                adapter.DataAdapter.Fill(data);
                return data;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(StringTable.LoadByTypeError(), sourceException);
            }
        }

        /// <summary>
        /// Amount on the given day for the owner through the first on-date command; 0.0 for DBNull.
        /// </summary>
        public static double GetAmountOnDateFirstVariant(Guid ownerId, DateTime date)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectAmountOnDateCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.StartDateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.EndDateParameter(), RecordHelper.ToDbValue(date.Date));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                return Information.IsDBNull(result) ? 0.0 : Conversions.ToDouble(result);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                // string.Format with an empty argument array still parses the template, so the
                // message text must hold no placeholders for the format call to succeed.
                throw new DataAccessException(string.Format(StringTable.AmountOnDateError(), Array.Empty<object>()), sourceException);
            }
        }

        /// <summary>
        /// Same binding and DBNull handling as the first variant, but with the second on-date
        /// command and its own error message.
        /// </summary>
        public static double GetAmountOnDateSecondVariant(Guid ownerId, DateTime date)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectAmountOnDateSecondCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.StartDateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.EndDateParameter(), RecordHelper.ToDbValue(date.Date));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                return Information.IsDBNull(result) ? 0.0 : Conversions.ToDouble(result);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(StringTable.AmountOnDateSecondError(), sourceException);
            }
        }

        /// <summary>
        /// Daily amount for owner and day with both bounds at midnight of that day; failures reuse
        /// the second on-date variant's message.
        /// </summary>
        public static double GetDailyAmount(Guid ownerId, DateTime date)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectDailyAmountCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.StartDateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.EndDateParameter(), RecordHelper.ToDbValue(date.Date));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                return Information.IsDBNull(result) ? 0.0 : Conversions.ToDouble(result);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(StringTable.AmountOnDateSecondError(), sourceException);
            }
        }

        /// <summary>
        /// Day total through its own command with the same bindings; the error message is formatted
        /// with no arguments, as in the first on-date variant.
        /// </summary>
        public static double GetDailyAmountTotal(Guid ownerId, DateTime date)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectDailyAmountTotalCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.StartDateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.EndDateParameter(), RecordHelper.ToDbValue(date.Date));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                return Information.IsDBNull(result) ? 0.0 : Conversions.ToDouble(result);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(string.Format(StringTable.AmountOnDateError(), Array.Empty<object>()), sourceException);
            }
        }

        /// <summary>
        /// Looks up a Guid by one key parameter; DBNull gives Guid.Empty, and any other scalar is
        /// turned into text and parsed, so a value that is not a Guid string raises
        /// FormatException, which the catch wraps.
        /// </summary>
        public static Guid GetIdByKey(Guid key)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectIdByKeyCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.KeyParameter(), RecordHelper.ToDbValue(key));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                return Information.IsDBNull(result) ? Guid.Empty : new Guid(result.ToString());
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(StringTable.IdByKeyError(), sourceException);
            }
        }

        /// <summary>
        /// Loads the rows linked to key into a new data set through the link-key select; only the
        /// key is bound, with no owner parameter.
        /// </summary>
        public static CreditorRegistryDataSet LoadDataSetByKey(Guid key)
        {
            CreditorRegistryDataSet data = new CreditorRegistryDataSet();
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectByLinkKeyCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LinkKeyParameter(), RecordHelper.ToDbValue(key));
                adapter.DataAdapter.Fill(data);
                return data;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(StringTable.LoadByKeyError(), sourceException);
            }
        }

        /// <summary>
        /// Count for owner, type and day, with both date bounds set to the day at midnight; 0 for
        /// DBNull.
        /// </summary>
        public static int GetCountByTypeAndDate(Guid ownerId, byte type, DateTime date)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.DataAdapter.SelectCommand = adapter.SelectCountByTypeAndDateCommand();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.TypeParameter(), RecordHelper.ToDbValue(type));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.StartDateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.EndDateParameter(), RecordHelper.ToDbValue(date.Date));
                object result = adapter.DataAdapter.SelectCommand.ExecuteScalar();
                return Information.IsDBNull(result) ? 0 : Conversions.ToInteger(result);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                throw new DataAccessException(StringTable.CountByDateError(), sourceException);
            }
        }

        /// <summary>
        /// Counts through SalesReport rather than a select command: an Assignment for the owner
        /// with no transaction goes to the report, and CountForAllCategories for the date, with its
        /// flag true, is returned as is.
        /// </summary>
        public static int CountByDateThroughService(Guid ownerId, DateTime date)
        {
            try
            {
                var report = new SalesReport(new Assignment(ownerId, (IDbTransaction)null));
                return report.CountForAllCategories(date, true);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                // Failures are wrapped with the same message as GetCountByTypeAndDate.
                throw new DataAccessException(StringTable.CountByDateError(), sourceException);
            }
        }

        /// <summary>
        /// Runs the record-count query on a connection opened from configuration rather than the
        /// shared one, and has no catch, so errors reach the caller unwrapped.
        /// </summary>
        public static long GetRecordCountByKey(Guid ownerId)
        {
            // Both using blocks dispose the command and the connection even when ExecuteScalar
            // throws.
            using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = StringTable.RecordCountQuery();
                    // Unlike the adapter methods, the owner id is bound with an explicit
                    // DbType.Guid and without ToDbValue.
                    DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), ownerId, DbType.Guid);
                    // Visual Basic conversion turns the scalar into a long; a null scalar, as from
                    // an empty result, gives 0.
                    return Conversions.ToLong(command.ExecuteScalar());
                }
            }
        }

        /// <summary>
        /// Same as GetRecordCountByKey, with its own connection and no catch, but running the
        /// row-count query text.
        /// </summary>
        public static long GetRowCountByKey(Guid ownerId)
        {
            using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = StringTable.RowCountQuery();
                    DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), ownerId, DbType.Guid);
                    return Conversions.ToLong(command.ExecuteScalar());
                }
            }
        }

        /// <summary>
        /// Maps a kind and status pair to a byte code: only kinds 3, 10, 43, 44 and 50 give a
        /// non-zero code, and for them status 1, 2, 3 and 4 give 4, 5, 7 and 6. Kind 43 with status
        /// 3 gives 7; kind 10 with status 5, or kind 5 with any status, gives 0.
        /// </summary>
        public static byte MapStatusToCode(long kind, long status)
        {
            bool inFirstSet = kind == 3L || kind == 10L;
            bool inSecondSet = kind == 43L || kind == 44L;
            bool inThirdSet = kind == 50L;
            byte code;
            // The flags are joined with the non-short-circuit | operator, which here gives the
            // same result as || because each operand is an already computed bool.
            if ((inFirstSet | inSecondSet | inThirdSet) && status == 1L)
            {
                code = 4;
            }
            else if ((inFirstSet | inSecondSet | inThirdSet) && status == 2L)
            {
                code = 5;
            }
            else if ((inFirstSet | inSecondSet | inThirdSet) && status == 3L)
            {
                code = 7;
            }
            else if ((inFirstSet | inSecondSet | inThirdSet) && status == 4L)
            {
                code = 6;
            }
            else
            {
                code = 0;
            }

            return code;
        }

        /// <summary>
        /// Maps a code to a level: 4 to 1, 5 to 2, 7 to 3, 6 to 4, and any other code, including
        /// the 0 that MapStatusToCode returns for unmatched input, to 1. Chaining both, kind 10
        /// with status 4 gives code 6 and then level 4.
        /// </summary>
        public static byte MapCodeToLevel(long kind, long code)
        {
            byte level;
            if (code == 4L)
            {
                level = 1;
            }
            else if (code == 5L)
            {
                level = 2;
            }
            else if (code == 7L)
            {
                level = 3;
            }
            else
            {
                level = code == 6L ? (byte)4 : (byte)1;
            }

            return level;
        }

        /// <summary>
        /// Creates a registry row with a fresh Identifier from Guid.NewGuid; this method does not
        /// add the row to RegistryTable, so it must be added there before a save can see it as an
        /// Added row.
        /// </summary>
        public static CreditorRegistryDataSet.CreditorRegistryRow CreateNewItem(CreditorRegistryDataSet data)
        {
            CreditorRegistryDataSet.CreditorRegistryRow row = data.RegistryTable.NewCreditorRegistryRow();
            row.Identifier = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Saves a registry data set: all adapters share one transaction, the master record goes in
        /// first, each registry row is passed to SaveDemandItem with the master id, added rows are
        /// written, and the links command runs last.
        /// </summary>
        public static void SaveChanges(CreditorRegistryDataSet data, string label = "", IDbTransaction transaction = null)
        {
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            // The history and address adapters are created here so that SaveDemandItem writes
            // through them inside the same transaction.
            HistoryStore history = new HistoryStore(ref DbConnectionManager.Connection);
            AddressAdapterSet addresses = new AddressAdapterSet(ref DbConnectionManager.Connection);
            try
            {
                // With no caller transaction a ReadCommitted one is begun on the adapter's
                // connection and this method owns its commit and rollback; a supplied transaction
                // is only joined.
                adapter.Transaction = transaction == null ? adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted) : transaction;
                // Every command that may run is enlisted before the first write, so the inserts,
                // updates, select and links command all commit or roll back together.
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.UpdateLinksCommand().Transaction = adapter.Transaction;
                adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
                history.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                addresses.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                // Must follow the enlistment, because InsertMasterRecord enlists its own commands
                // in adapter.Transaction; the Guid it returns, Guid.Empty when nothing was added,
                // goes to every SaveDemandItem call.
                Guid masterId = InsertMasterRecord(data, adapter);
                foreach (CreditorRegistryDataSet.CreditorRegistryRow item in data.RegistryTable)
                {
                    SaveDemandItem(item, adapter, data, Guid.Empty, masterId, label, history, addresses);
                }

                // GetChanges returns null when no row is in the Added state, hence the check
                // before Update.
                DataSet addedRows = data.GetChanges(DataRowState.Added);
                if (addedRows != null)
                {
                    adapter.DataAdapter.Update(addedRows);
                }

                // The links command runs only after the added rows are written, within the same
                // transaction.
                adapter.UpdateLinksCommand().ExecuteNonQuery();
                if (transaction is null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                if (transaction is null)
                {
                    // The null-conditional covers a failure before any transaction was assigned,
                    // such as BeginTransaction itself throwing.
                    adapter.Transaction?.Rollback();
                }

                throw new DataAccessException(StringTable.SaveChangesError(), sourceException);
            }
        }

        /// <summary>
        /// Saves in the same way as SaveChanges. A transaction supplied by the caller is used
        /// and left for the caller to commit or roll back.
        /// </summary>
        public static Guid SaveAndReturnId(CreditorRegistryDataSet data, string label = "", IDbTransaction transaction = null)
        {
            // Follows the same steps as SaveChanges, then returns the Identifier of the first
            // Added registry row.
            ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
            HistoryStore history = new HistoryStore(ref DbConnectionManager.Connection);
            AddressAdapterSet addresses = new AddressAdapterSet(ref DbConnectionManager.Connection);
            try
            {
                adapter.Transaction = transaction == null ? adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted) : transaction;
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.UpdateLinksCommand().Transaction = adapter.Transaction;
                adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
                history.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                addresses.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                Guid masterId = InsertMasterRecord(data, adapter);
                foreach (CreditorRegistryDataSet.CreditorRegistryRow item in data.RegistryTable)
                {
                    SaveDemandItem(item, adapter, data, Guid.Empty, masterId, label, history, addresses);
                }

                adapter.DataAdapter.Update(data.GetChanges(DataRowState.Added));
                adapter.UpdateLinksCommand().ExecuteNonQuery();
                // Takes the first Added registry row from a GetChanges copy; its Identifier is a
                // column value already held in the data set, so reading it does not depend on the
                // commit.
                CreditorRegistryDataSet.CreditorRegistryRow row = (CreditorRegistryDataSet.CreditorRegistryRow)data.RegistryTable.GetChanges(DataRowState.Added).Rows[0];
                if (transaction is null)
                {
                    adapter.Transaction.Commit();
                }

                // Reached only after a successful commit when this method owns the transaction; a
                // failed commit goes to the catch and no id is returned.
                return row.Identifier;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var sourceException = ex;
                if (transaction is null)
                {
                    adapter.Transaction?.Rollback();
                }

                throw new DataAccessException(StringTable.SaveChangesError(), sourceException);
            }
        }

        /// <summary>
        /// Writes the master creditor record from the added part of the data set and returns its
        /// Identifier; returns Guid.Empty when nothing is Added or when the added part has no
        /// creditor rows.
        /// </summary>
        private static Guid InsertMasterRecord(CreditorRegistryDataSet data, ChildAdapter adapter)
        {
            ClaimRegistryDataAccess registry = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
            // The registry adapter's insert and UpdateIsRootCommand join adapter.Transaction, so
            // that transaction must be set before this method is called.
            registry.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
            registry.UpdateIsRootCommand().Transaction = adapter.Transaction;
            CreditorRegistryDataSet added = (CreditorRegistryDataSet)data.GetChanges(DataRowState.Added);
            Guid result;
            if (added == null)
            {
                result = Guid.Empty;
            }
            else
            {
                string message = string.Empty;
                // Two guard checks on the added rows run before any write here: the first returns
                // its reason through message, which becomes the exception text, and the second
                // throws with a fixed StringTable message.
                if (!DataSetLoader2.CanDelete(added, adapter.Transaction, ref message))
                {
                    throw new Exception(message);
                }

                if (!CanRemoveDemand(added, adapter.Transaction))
                {
                    throw new Exception(StringTable.DemandNotRemovableError());
                }

                // default for Guid is Guid.Empty, which stays the result when no creditor row was
                // added.
                Guid masterId = default;
                if (added.CreditorTable.Count > 0)
                {
                    // Writes the added rows through the registry adapter, takes the first added
                    // creditor row as the master, and runs UpdateIsRootCommand in the same
                    // transaction.
                    registry.DataAdapter.Update(data.GetChanges(DataRowState.Added));
                    CreditorRegistryDataSet.CreditorRow creditor = (CreditorRegistryDataSet.CreditorRow)data.CreditorTable.GetChanges(DataRowState.Added).Rows[0];
                    registry.UpdateIsRootCommand().ExecuteNonQuery();
                    masterId = creditor.Identifier;
                }

                result = masterId;
            }

            return result;
        }

        /// <summary>
        /// For each row linked to item whose Column38 is null, loads that child twice, edits one
        /// copy to take item's CreditorId with a new Count and an extended City2, and passes both
        /// copies with flag to SaveDemandChanges.
        /// </summary>
        private static void SaveChildRecords(CreditorRegistryDataSet.CreditorRegistryRow item, bool flag, IDbTransaction transaction, string label)
        {
            CreditorRegistryDataSet linked = new CreditorRegistryDataSet();
            LoadByLink(item.Identifier, linked, transaction);
            if (linked.RegistryTable.Count > 0)
            {
                foreach (CreditorRegistryDataSet.CreditorRegistryRow child in linked.RegistryTable)
                {
                    if (child.IsColumn38Null())
                    {
                        // source receives the edits while target is filled separately and left
                        // untouched, so SaveDemandChanges gets the edited row alongside the stored
                        // state.
                        CreditorRegistryDataSet source = new CreditorRegistryDataSet();
                        CreditorRegistryDataSet target = new CreditorRegistryDataSet();
                        FillLogged(child.Identifier, source, transaction, null);
                        FillLogged(child.Identifier, target, transaction, null);
                        // Indexing at 0 requires FillLogged to have loaded the child row into
                        // RegistryTable.
                        CreditorRegistryDataSet.CreditorRegistryRow copy = source.RegistryTable[0];
                        copy.CreditorId = item.CreditorId;
                        // AccountId is read only when Column39 is not null; otherwise Guid.Empty
                        // goes to the sequence lookup.
                        Guid accountId = Guid.Empty;
                        if (!copy.IsColumn39Null())
                        {
                            accountId = copy.AccountId;
                        }

                        // Count is computed before City2 because the label format on the next line
                        // uses the new Count as its first argument.
                        copy.Count = NextSequenceWithType(copy.GroupId, copy.StatusCode, copy.Priority, accountId, transaction);
                        // JoinWithSeparator combines the existing City2 with text formatted from
                        // the new Count and ExtractFirstGroup of label.
                        copy.City2 = DataSetLoader2.JoinWithSeparator(copy.City2, string.Format(StringTable.ChildLabelFormat(), copy.Count, DataSetLoader2.ExtractFirstGroup(label)));
                        SaveDemandChanges(copy, target.RegistryTable[0], flag, source, transaction, false);
                    }
                }
            }
        }
    }
}
