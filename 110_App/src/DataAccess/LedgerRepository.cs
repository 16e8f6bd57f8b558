/*
 * Reads and writes ledger entry rows (the Entries table of CreditorRegistryDataSet) and recomputes
 * credit totals on its registry rows. Most methods build a HistoryStore on the shared
 * DbConnectionManager.Connection, point its DataAdapter.SelectCommand at one of the store's named
 * commands, bind parameters, and then either fill a dataset or read a scalar. Write methods join
 * the caller's transaction when one is passed; otherwise they open their own ReadCommitted
 * transaction and commit or roll it back themselves. Entries form chains through SourceId, OwnerId
 * and ParentId, and SaveEntry, RelinkChain and DeleteWithChildren rewrite those links so the chain
 * stays connected. Failures are mostly rethrown as DataAccessException, with a StringTable message
 * and the original exception as the inner exception.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.CompilerServices;
using App.Data2;
using App.Data4;
using App.Resources;
using AppointmentSync;
using Comparers;
using CreditorRegistry;
using DataSync;
using Reporting;

namespace DataAccess
{
    /// <summary>
    /// Holds no state of its own: every member is static, and the only thing the members share is
    /// DbConnectionManager.Connection. The public constructor and ComVisible attribute let COM
    /// clients create an instance, but they gain nothing from that instance beyond the static
    /// methods.
    /// </summary>
    [ComVisible(true)]
    public class LedgerRepository
    {
        public LedgerRepository()
        {
        }

        #region Получение данных
        /// <summary>
        /// Fills dataSet from the store's default select command, filtered by the history-id
        /// parameter. DeleteWithChildren, GetPrevious and GetNext call this with a single id and
        /// then read Entries[0], so for them a missing id means that indexing throws. Fill adds
        /// rows to whatever dataSet already holds.
        /// </summary>
        public static void FillByGuid(Guid id, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                // The caller's transaction is put on the command itself, because that is the
                // object ADO.NET executes. Without it the read would run outside the caller's open
                // transaction and would not see that transaction's uncommitted rows.
                if (transaction != null)
                {
                    store.DataAdapter.SelectCommand.Transaction = transaction;
                }

                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.HistoryIdParameter(), RecordHelper.ToDbValue(id));
                store.DataAdapter.Fill(dataSet);
            }
            catch (Exception exception)
            {
                // Any provider or conversion error is wrapped once here. Callers catch
                // DataAccessException and find the original error in InnerException.
                throw new DataAccessException(StringTable.FillHistoryError(), exception);
            }
        }

        /// <summary>
        /// Loads entries for an outcome id up to a day. Only date.Date is bound, so a call with a
        /// time of day binds midnight of the same day. GetLastEntryBefore and HasNoPrior pass
        /// DateTime.MaxValue to reach the latest stored day. The store's InsertHistory command
        /// serves as the select here.
        /// </summary>
        public static void FillByGuidAndDate(Guid id, DateTime date, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                // The SelectCommand is swapped first because the transaction and the parameters
                // below are applied to whatever command SelectCommand points at when those lines
                // run. Reversing the order would put them on the default command, which is then
                // discarded.
                store.DataAdapter.SelectCommand = store.InsertHistory;
                if (transaction != null)
                {
                    store.DataAdapter.SelectCommand.Transaction = transaction;
                }

                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.OutcomeIdParameter(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                store.DataAdapter.Fill(dataSet);
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.FillHistoryByDateError(), exception);
            }
        }

        /// <summary>
        /// Loads entries by day alone using SelectPaidOutcomes. ComputeEntryTotals calls this,
        /// without a transaction, to gather the related supplier entries it adds to each credit
        /// limit.
        /// </summary>
        public static void FillByDate(DateTime date, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                store.DataAdapter.SelectCommand = store.SelectPaidOutcomes;
                if (transaction != null)
                {
                    store.DataAdapter.SelectCommand.Transaction = transaction;
                }

                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                store.DataAdapter.Fill(dataSet);
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.FillPaidOutcomesError(), exception);
            }
        }

        /// <summary>
        /// Same shape as FillByGuidAndDate, but it binds the id as the claim-id parameter and runs
        /// UpdatePaidOutcomes. HasNoPrior calls it with a registry's SupplierId to find entries
        /// from other profiles.
        /// </summary>
        public static void FillByGuidAndDateAlt(Guid id, DateTime date, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                store.DataAdapter.SelectCommand = store.UpdatePaidOutcomes;
                if (transaction != null)
                {
                    store.DataAdapter.SelectCommand.Transaction = transaction;
                }

                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.ClaimIdParameter(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                store.DataAdapter.Fill(dataSet);
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.FillPaidOutcomesForClaimError(), exception);
            }
        }

        /// <summary>
        /// Has no transaction parameter, so this fill always runs outside any transaction, even
        /// when the connection has one open.
        /// </summary>
        public static void FillById(CreditorRegistryDataSet dataSet, Guid id)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                store.DataAdapter.SelectCommand = store.SelectHistoryWithoutRoot;
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                store.DataAdapter.Fill(dataSet);
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.FillHistoryWithoutRootError(), exception);
            }
        }

        /// <summary>
        /// Binds the same outcome-id and day as FillByGuidAndDate, but runs the store's
        /// DeleteHistory command as the select. It also reports failures with the same
        /// FillHistoryByDateError message, so the message alone does not tell the two apart.
        /// </summary>
        public static void FillByGuidAndDateSecondary(Guid id, DateTime date, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                store.DataAdapter.SelectCommand = store.DeleteHistory;
                if (transaction != null)
                {
                    store.DataAdapter.SelectCommand.Transaction = transaction;
                }

                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.OutcomeIdParameter(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                store.DataAdapter.Fill(dataSet);
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.FillHistoryByDateError(), exception);
            }
        }

        /// <summary>
        /// Fills entries that share the latest record's owner, kind and sub-kind.
        /// AmountQueries.TryGetLatest resolves those values from id. When it reports nothing found,
        /// the method returns quietly and leaves dataSet unchanged.
        /// </summary>
        public static void FillWithDerivedCommand(Guid id, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            bool isAlternative = false;
            try
            {
                Guid ownerId = Guid.Empty;
                long kind = -1L;
                long subKind = -1L;
                Guid itemId = default(Guid);
                if (!AmountQueries.TryGetLatest(id, ref ownerId, ref kind, ref subKind, ref isAlternative, transaction, ref itemId))
                {
                    return;
                }

                store.DataAdapter.SelectCommand = store.SelectHistory;
                IDbCommand command = store.DataAdapter.SelectCommand;
                // The flag from TryGetLatest decides which one of two filter fragments is appended
                // to SelectHistory's text. The three parameters bound afterwards go with that
                // combined text.
                if (isAlternative)
                {
                    command.CommandText += StringTable.AlternativeKindFilter();
                }
                else
                {
                    command.CommandText += StringTable.MainKindFilter();
                }

                if (transaction != null)
                {
                    store.DataAdapter.SelectCommand.Transaction = transaction;
                }

                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.KindParameter(), RecordHelper.ToDbValue(kind));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.SubKindParameter(), RecordHelper.ToDbValue(subKind));
                store.DataAdapter.Fill(dataSet);
            }
            catch (Exception exception)
            {
                // A failure inside TryGetLatest also lands here, so it is reported with the
                // by-date fill message.
                throw new DataAccessException(StringTable.FillHistoryByDateError(), exception);
            }
        }

        /// <summary>
        /// Runs SelectHistoryLocked inside a transaction. Without a caller transaction, it begins a
        /// ReadCommitted one on the shared connection, commits it after the fill and rolls it back
        /// on failure. A transaction passed in is only used, never committed or rolled back, so the
        /// caller still has to finish it.
        /// </summary>
        public static void FillInTransaction(Guid id, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            IDbTransaction currentTransaction;
            if (transaction == null)
            {
                currentTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            }
            else
            {
                currentTransaction = transaction;
            }

            try
            {
                // The transaction is set on both the store and the select command. The command's
                // Transaction is the one ADO.NET uses when Fill executes.
                store.Transaction = currentTransaction;
                store.DataAdapter.SelectCommand = store.SelectHistoryLocked;
                store.DataAdapter.SelectCommand.Transaction = currentTransaction;
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                store.DataAdapter.Fill(dataSet);
                // The commit is limited to the transaction this method began. Committing a
                // caller's transaction here would end the caller's unit of work too early.
                if (transaction == null)
                {
                    currentTransaction.Commit();
                }
            }
            catch (Exception exception)
            {
                if (transaction == null)
                {
                    currentTransaction.Rollback();
                }
                throw new DataAccessException(StringTable.FillLockedHistoryError(), exception);
            }
        }

        /// <summary>
        /// Same flow as FillInTransaction, but it runs SelectOutcomeKeys and reports failures with
        /// FillOutcomeKeysError. The transaction is begun inside the try block here rather than
        /// before it.
        /// </summary>
        public static void FillInTransactionLazy(Guid id, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            IDbTransaction currentTransaction = null;
            try
            {
                if (transaction == null)
                {
                    currentTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    currentTransaction = transaction;
                }

                store.Transaction = currentTransaction;
                store.DataAdapter.SelectCommand = store.SelectOutcomeKeys;
                store.DataAdapter.SelectCommand.Transaction = currentTransaction;
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                store.DataAdapter.Fill(dataSet);
                if (transaction == null)
                {
                    currentTransaction.Commit();
                }
            }
            catch (Exception exception)
            {
                if (transaction == null)
                {
                    currentTransaction.Rollback();
                }
                throw new DataAccessException(StringTable.FillOutcomeKeysError(), exception);
            }
        }

        /// <summary>
        /// Returns a new dataset filled by the store's InsertCommand, used as a select, for an
        /// outcome id. There is no transaction parameter, so the read runs outside any open
        /// transaction.
        /// </summary>
        public static CreditorRegistryDataSet LoadByGuid(Guid id)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                var dataSet = new CreditorRegistryDataSet();
                store.DataAdapter.SelectCommand = store.InsertCommand;
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.OutcomeIdParameter(), RecordHelper.ToDbValue(id));
                store.DataAdapter.Fill(dataSet);
                return dataSet;
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.LoadHistoryError(), exception);
            }
        }

        /// <summary>
        /// Collects the first column of each row from the store's root lookup for id, read as a
        /// Guid in reader order. It returns an empty list when nothing matches. A DBNull in that
        /// column makes GetGuid throw, which surfaces as DataAccessException. DeleteEntriesByIds
        /// runs one command per returned id.
        /// </summary>
        public static List<Guid> ListGuids(Guid id, IDbTransaction transaction = null)
        {
            var result = new List<Guid>();
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                IDbCommand command = store.CreateRootLookup(id);
                if (transaction != null)
                {
                    command.Transaction = transaction;
                }

                // The command and reader are both disposed when reading ends, including when an
                // exception leaves the loop early.
                using (command)
                {
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(reader.GetGuid(0));
                        }
                    }
                }
                return result;
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.ListHistoryError(), exception);
            }
        }

        /// <summary>
        /// Lets a caller read on a connection of its choice; null falls back to the shared
        /// connection. The store takes the local variable by ref, so anything the store assigns
        /// through that ref changes only this local, not DbConnectionManager.Connection or the
        /// caller's argument.
        /// </summary>
        public static CreditorRegistryDataSet LoadByGuidOnConnection(Guid id, IDbConnection connection = null)
        {
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }

            var store = new HistoryStore(ref connection);
            try
            {
                var dataSet = new CreditorRegistryDataSet();
                store.DataAdapter.SelectCommand = store.CountHistory;
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                store.DataAdapter.Fill(dataSet);
                return dataSet;
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.CountHistoryError(), exception);
            }
        }

        /// <summary>
        /// Loads the registry rows for id, recomputes them with ComputeEntryTotals (related
        /// supplier entries included), and returns the first row's CreditLimit, which that call has
        /// just overwritten. The date and ownerId are passed on unchanged. If FillLogged yields no
        /// registry row, Registries[0] throws.
        /// </summary>
        public static decimal GetBalance(Guid id, DateTime date, Guid ownerId, bool includeClosed = false)
        {
            var dataSet = new CreditorRegistryDataSet();
            AmountQueries.FillLogged(id, dataSet, null, null);
            ComputeEntryTotals(dataSet, date, ownerId, includeClosed, false);
            return dataSet.Registries[0].CreditLimit;
        }

        /// <summary>
        /// Overwrites totals on every registry row already in dataSet. CreditLimit becomes the sum
        /// of Amount over loaded entries whose AltId is the row's ProfileId. Rows with a SupplierId
        /// also add related entries for that supplier from other profiles that have ColF null.
        /// Balance3 and the two percentages are derived from CreditLimit and Fee2. Entry rows are
        /// loaded into separate datasets, so the caller's dataSet gains no entry rows.
        /// </summary>
        public static void ComputeEntryTotals(CreditorRegistryDataSet dataSet, DateTime date, Guid ownerId, bool includeClosed = false, bool skipRelated = false)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                store.DataAdapter.SelectCommand = store.SecondaryCommand;
                IDbCommand command = store.DataAdapter.SelectCommand;
                // Exactly one of the two filter fragments is appended, chosen by includeClosed.
                // GetBalance passes false by default, so it gets the fragment for excluding closed
                // entries.
                if (!includeClosed)
                {
                    command.CommandText += StringTable.ExcludeClosedFilter();
                }
                else
                {
                    command.CommandText += StringTable.IncludeClosedFilter();
                }

                // Unlike most methods here, the full date including its time of day is bound, not
                // date.Date.
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.PeriodDateParameter(), RecordHelper.ToDbValue(date));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.OwnerIdParameter(), RecordHelper.ToDbValue(ownerId));
                var loaded = new CreditorRegistryDataSet();
                store.DataAdapter.Fill(loaded);

                var related = new CreditorRegistryDataSet();
                // With skipRelated true, related stays empty, so the supplier adjustment below
                // adds 0 to every row.
                if (!skipRelated)
                {
                    FillByDate(date, related, null);
                }

                // The entries left by ReportBuilder.ExcludeLinks are materialised once and then
                // scanned once per registry row.
                List<CreditorRegistryDataSet.CreditorRow2> entries = ReportBuilder.ExcludeLinks(loaded.Entries).ToList();
                foreach (CreditorRegistryDataSet.CreditorRegistryRow record in dataSet.Registries)
                {
                    Guid profileId = record.ProfileId;
                    // Sum over no matching entries is 0, so a profile without entries ends with
                    // CreditLimit 0, whatever value it held before.
                    record.CreditLimit = entries.Where(entry => entry.AltId == profileId).Sum(entry => entry.Amount);
                    // SupplierId is read only when IsColumn45Null is false. When it is true,
                    // CreditLimit keeps just the profile's own sum.
                    if (!record.IsColumn45Null())
                    {
                        Guid supplierId = record.SupplierId;
                        // Entries whose AltId is this profile are left out here, so only supplier
                        // entries belonging to other profiles, with ColF null, raise the limit.
                        record.CreditLimit += related.Entries
                            .Where(entry => entry.IsColFNull() && entry.Id == supplierId && entry.AltId != profileId)
                            .Sum(entry => entry.Amount);
                    }

                    // Worked example: Fee2 200 and CreditLimit 50 give Balance3 150, Amount2 25.00
                    // (50/200*100) and Balance 75.0 (150/200*100).
                    record.Balance3 = record.Fee2 - record.CreditLimit;
                    // With Fee2 zero or negative, the two percentage fields keep their previous
                    // values. This also avoids decimal division by zero, which would throw
                    // DivideByZeroException.
                    if (record.Fee2 > 0m)
                    {
                        // Math.Round on a decimal with two places uses banker's rounding by
                        // default. For example, 1/3 of Fee2 gives 33.33, and an exact half such as
                        // 12.345 becomes 12.34.
                        record.Amount2 = Math.Round(record.CreditLimit / record.Fee2 * 100m, 2);
                        // Balance is a double field, so the rounded decimal percentage is
                        // converted only after rounding. That keeps the two-place rounding exact
                        // before the conversion.
                        record.Balance = Convert.ToDouble(Math.Round(record.Balance3 / record.Fee2 * 100m, 2));
                    }
                }
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.ComputeTotalsError(), exception);
            }
        }

        /// <summary>
        /// Chooses one of three scalar queries by which sub-kind is nonzero, checking subKind
        /// first. Example: subKind 0 with alternativeSubKind 4 runs SelectOutcomeById with 4 bound.
        /// Both 0 runs SelectOutcomes with 0 bound. subKind 2 wins over any alternative and runs
        /// UpdateOutcomeTotals with 2.
        /// </summary>
        public static double GetAmountWithFallback(Guid id, Guid accountId, byte kind, DateTime date, byte subKind, byte alternativeSubKind)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                // Stays 0 in the third branch, so the sub-kind parameter is still bound (as 0) for
                // SelectOutcomes.
                byte usedSubKind = 0;
                if (subKind > 0)
                {
                    store.DataAdapter.SelectCommand = store.UpdateOutcomeTotals;
                    usedSubKind = subKind;
                }
                else if (alternativeSubKind > 0)
                {
                    store.DataAdapter.SelectCommand = store.SelectOutcomeById;
                    usedSubKind = alternativeSubKind;
                }
                else
                {
                    store.DataAdapter.SelectCommand = store.SelectOutcomes;
                }

                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.AccountIdParameter(), RecordHelper.ToDbValue(accountId));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.KindParameter(), RecordHelper.ToDbValue(kind));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.SubKindParameter(), RecordHelper.ToDbValue(usedSubKind));
                object value = store.DataAdapter.SelectCommand.ExecuteScalar();
                if (Convert.IsDBNull(value))
                {
                    return 0d;
                }
                return Conversions.ToDouble(value);
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.QueryAmountError(), exception);
            }
        }

        /// <summary>
        /// Kind 3 or 10 combined with subKind 3 runs InsertOutcome. Every other combination, for
        /// example kind 3 with subKind 2 or kind 5 with subKind 3, runs UpdateOutcome. The same
        /// five parameters are bound in both cases.
        /// </summary>
        public static double GetAmountByType(Guid id, Guid accountId, byte kind, DateTime date, byte subKind)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                // The non-short-circuit | evaluates both kind comparisons, but on bools it gives
                // the same result as ||.
                if ((kind == 3 | kind == 10) && subKind == 3)
                {
                    store.DataAdapter.SelectCommand = store.InsertOutcome;
                }
                else
                {
                    store.DataAdapter.SelectCommand = store.UpdateOutcome;
                }

                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.AccountIdParameter(), RecordHelper.ToDbValue(accountId));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.KindParameter(), RecordHelper.ToDbValue(kind));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.SubKindParameter(), RecordHelper.ToDbValue(subKind));
                object value = store.DataAdapter.SelectCommand.ExecuteScalar();
                if (Convert.IsDBNull(value))
                {
                    return 0d;
                }
                return Conversions.ToDouble(value);
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.QueryAmountError(), exception);
            }
        }

        /// <summary>
        /// Unlike the other loaders, it binds id with an explicit DbType.Guid through AddParameter
        /// instead of converting it with RecordHelper.ToDbValue. It runs the store's DeleteOutcome
        /// command as the select.
        /// </summary>
        public static CreditorRegistryDataSet LoadByIdTyped(Guid id)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                var dataSet = new CreditorRegistryDataSet();
                store.DataAdapter.SelectCommand = store.DeleteOutcome;
                DbAdapterHelper.AddParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), id, DbType.Guid);
                store.DataAdapter.Fill(dataSet);
                return dataSet;
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.LoadOutcomeError(), exception);
            }
        }

        /// <summary>
        /// Binds rootId twice, under the root-id and second-root-id names, together with id, kind
        /// and date.Date. It returns the SelectOutcomeTotals scalar as a double, with 0 for DBNull.
        /// </summary>
        public static double GetAmountForDate(Guid id, Guid rootId, byte kind, DateTime date)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                store.DataAdapter.SelectCommand = store.SelectOutcomeTotals;
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.RootIdParameter(), RecordHelper.ToDbValue(rootId));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.KindParameter(), RecordHelper.ToDbValue(kind));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.SecondRootIdParameter(), RecordHelper.ToDbValue(rootId));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                object value = store.DataAdapter.SelectCommand.ExecuteScalar();
                if (Convert.IsDBNull(value))
                {
                    return 0d;
                }
                return Conversions.ToDouble(value);
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.QueryOutcomeTotalsError(), exception);
            }
        }

        /// <summary>
        /// Runs UpdateTransferById as a scalar query with id, kind and date.Date, adding the date
        /// parameter three times with the same value. The result is converted to double, with 0 for
        /// DBNull.
        /// </summary>
        public static double GetAmountByCode(Guid id, byte kind, DateTime date)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                store.DataAdapter.SelectCommand = store.UpdateTransferById;
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.KindParameter(), RecordHelper.ToDbValue(kind));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                object value = store.DataAdapter.SelectCommand.ExecuteScalar();
                if (Convert.IsDBNull(value))
                {
                    return 0d;
                }
                return Conversions.ToDouble(value);
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.QueryAmountError(), exception);
            }
        }

        /// <summary>
        /// Runs SelectRootsByStatus as a scalar with id and date.Date, adding the date parameter
        /// three times. A DBNull result gives 0.
        /// </summary>
        public static double GetTotalAmount(Guid id, DateTime date)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                store.DataAdapter.SelectCommand = store.SelectRootsByStatus;
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                object value = store.DataAdapter.SelectCommand.ExecuteScalar();
                if (Convert.IsDBNull(value))
                {
                    return 0d;
                }
                return Conversions.ToDouble(value);
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.QueryRootTotalsError(), exception);
            }
        }

        /// <summary>
        /// Same as GetTotalAmount in shape and in the error it reports, but runs
        /// SelectRootsByState.
        /// </summary>
        public static double GetTotalAmountAlt(Guid id, DateTime date)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                store.DataAdapter.SelectCommand = store.SelectRootsByState;
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                object value = store.DataAdapter.SelectCommand.ExecuteScalar();
                if (Convert.IsDBNull(value))
                {
                    return 0d;
                }
                return Conversions.ToDouble(value);
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.QueryRootTotalsError(), exception);
            }
        }

        /// <summary>
        /// Returns the entry that follows entry among rows of the same table with the same AltId,
        /// in ItemDetailComparer order. Example: rows sorted A, B, C; B gives C and C gives null. A
        /// row that is not in Table.Rows, such as one made by NewEntryRow but never added, gives
        /// IndexOf -1 and so null.
        /// </summary>
        public static CreditorRegistryDataSet.CreditorRow2 GetNextEntry(CreditorRegistryDataSet.CreditorRow2 entry)
        {
            List<CreditorRegistryDataSet.CreditorRow2> rows = entry.Table.Rows
                .Cast<CreditorRegistryDataSet.CreditorRow2>()
                .Where(row => row.AltId == entry.AltId)
                .ToList();
            // The sort works on the list copy, so the order of rows in the DataTable itself is
            // left as it was.
            rows.Sort(new ItemDetailComparer());
            int index = rows.IndexOf(entry);
            if (index != -1 && index + 1 < rows.Count)
            {
                return rows[index + 1];
            }
            return null;
        }

        /// <summary>
        /// Returns the scalar from one of two transfer queries plus one, for example 7 becomes 8.
        /// It returns 1 when the scalar is DBNull, cannot be converted, or is long.MaxValue so that
        /// the checked increment overflows. It returns -1 when TryGetLatest finds nothing. Owner,
        /// kind and sub-kind come from TryGetLatest, and its flag picks UpdateTransfers or
        /// SelectTransfers.
        /// </summary>
        private static long GetNextNumber(Guid id, IDbTransaction transaction = null)
        {
            bool isAlternative = false;
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                Guid ownerId = Guid.Empty;
                long kind = -1L;
                long subKind = -1L;
                Guid itemId = default(Guid);
                if (!AmountQueries.TryGetLatest(id, ref ownerId, ref kind, ref subKind, ref isAlternative, transaction, ref itemId))
                {
                    return -1L;
                }

                if (isAlternative)
                {
                    store.DataAdapter.SelectCommand = store.UpdateTransfers;
                }
                else
                {
                    store.DataAdapter.SelectCommand = store.SelectTransfers;
                }

                if (transaction != null)
                {
                    store.DataAdapter.SelectCommand.Transaction = transaction;
                }

                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(ownerId));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.KindParameter(), RecordHelper.ToDbValue(kind));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.SubKindParameter(), RecordHelper.ToDbValue(subKind));
                object value = store.DataAdapter.SelectCommand.ExecuteScalar();
                // This inner catch turns any conversion failure or OverflowException into 1
                // instead of letting it reach the outer DataAccessException handler.
                try
                {
                    if (Convert.IsDBNull(value))
                    {
                        return 1L;
                    }
                    return checked(Conversions.ToLong(value) + 1L);
                }
                catch (Exception)
                {
                    return 1L;
                }
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.NextNumberError(), exception);
            }
        }

        /// <summary>
        /// Chooses the number an entry for id should carry on date. It returns -1 when TryGetLatest
        /// finds nothing. Kinds accepted by AmountQueries.IsInMidRange delegate to GetNextNumber.
        /// Kinds accepted by IsCodeOneHundred derive the number from the linked document's last
        /// posting. All other kinds scan existing lots from the highest Number down.
        /// </summary>
        public static long GetNextNumberForDate(DateTime date, Guid id, IDbTransaction transaction = null)
        {
            bool isAlternative = false;
            Guid ownerId = Guid.Empty;
            long kind = -1L;
            long subKind = -1L;
            Guid itemId = Guid.Empty;
            if (!AmountQueries.TryGetLatest(id, ref ownerId, ref kind, ref subKind, ref isAlternative, transaction, ref itemId))
            {
                return -1L;
            }

            if (AmountQueries.IsInMidRange(kind))
            {
                return GetNextNumber(id, transaction);
            }

            if (AmountQueries.IsCodeOneHundred(kind))
            {
                // Procedures[0] and the First call further down throw when there is no procedure,
                // or no record whose HeaderId is itemId. Nothing here catches those exceptions, so
                // they reach the caller unwrapped.
                Guid linkedId = ProcedureService.LoadByIdentifierInTransaction(ownerId, transaction).Procedures[0].DocumentId;
                // Records are taken up to DateTime.MaxValue, so every stored record of the linked
                // document is included. Only the last posting of the record with header itemId is
                // used.
                LedgerEntry last = new RecordCollection(linkedId, DateTime.MaxValue, default(Guid), transaction)
                    .Records()
                    .First(snapshot => snapshot.HeaderId() == itemId)
                    .BuildPostings()
                    .LastOrDefault();
                if (last == null)
                {
                    return 1L;
                }
                // Reuses last.OwnerId when the posting uses the alternative date and either
                // belongs to id's group or date is not after ScheduledOn. Example: OwnerId 5,
                // UsesAltDate true, another group and date after ScheduledOn gives 6; the same
                // posting with date on ScheduledOn gives 5. The & on two bools evaluates both
                // sides.
                if (last.UsesAltDate & (last.GroupId == id || !(date > last.ScheduledOn)))
                {
                    return last.OwnerId;
                }
                return checked(last.OwnerId + 1L);
            }

            if (isAlternative)
            {
                // The alternative flag forces sub-kind 3 before MapStatusToCode turns kind and
                // sub-kind into the status code passed to LoadLots.
                subKind = 3L;
            }

            // The checked cast throws OverflowException when kind is above 255 or negative, so
            // such a kind never reaches LoadLots.
            List<CreditorRegistryDataSet.CreditorRow2> lots = ReportBuilder.LoadLots(new Assignment(ownerId, transaction), checked((byte)kind), AmountQueries.MapStatusToCode(kind, subKind), isAlternative, DateTime.MaxValue, false, transaction);
            lots = lots.OrderByDescending(row => row.Number).ToList();
            // Rows are visited from the highest Number down, and the first row with a non-empty
            // RegistryId ends the loop with Number + 1. Rows with an empty RegistryId give their
            // own Number when AltId is id, or Number + 1 when their due date is before date.
            // Otherwise the loop moves on. Example: row 4 due later than date and row 3 due
            // earlier gives 4. No lots, or no deciding row, gives 1.
            foreach (CreditorRegistryDataSet.CreditorRow2 row in lots)
            {
                if (row.RegistryId != Guid.Empty)
                {
                    return checked(row.Number + 1L);
                }
                if (row.AltId == id)
                {
                    return row.Number;
                }
                // DueDate is read only when IsColjNull is false, so a row without it can never
                // decide the number and the loop continues.
                if (!row.IsColjNull())
                {
                    if (row.DueDate.Date < date.Date)
                    {
                        return checked(row.Number + 1L);
                    }
                }
            }
            return 1L;
        }

        /// <summary>
        /// Returns the last row, in AmountQueries.SortContactRows order, among id's entries that
        /// match a DataTable.Select filter built from date, or null when none match. The date is
        /// formatted with a culture named by StringTable rather than the current culture. That
        /// keeps the literal in the filter text the same whatever the user's regional settings.
        /// </summary>
        public static CreditorRegistryDataSet.CreditorRow2 GetLastEntryBefore(Guid id, DateTime date, IDbTransaction transaction = null)
        {
            var dataSet = new CreditorRegistryDataSet();
            // DateTime.MaxValue loads every stored day for id, and the date cut is left to the
            // Select filter below.
            FillByGuidAndDate(id, DateTime.MaxValue, dataSet, transaction);
            string filter = string.Format(StringTable.DeletedBeforeFilterFormat(), date.ToString(CultureInfo.CreateSpecificCulture(StringTable.FilterCultureName())));
            List<CreditorRegistryDataSet.CreditorRow2> rows = AmountQueries.SortContactRows(dataSet.Entries.Select(filter));
            if (rows.Count == 0)
            {
                return null;
            }
            return rows[rows.Count - 1];
        }

        /// <summary>
        /// Reports whether the InsertRoot scalar for id, kind, sub-kind and period day is a
        /// positive count. DBNull gives false. A value that does not fit an int makes ToInteger
        /// throw, which is wrapped below.
        /// </summary>
        public static bool HasEntriesOnDate(Guid id, byte kind, byte subKind, DateTime date)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                store.DataAdapter.SelectCommand = store.InsertRoot;
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.KindParameter(), RecordHelper.ToDbValue(kind));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.SubKindParameter(), RecordHelper.ToDbValue(subKind));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.PeriodDateParameter(), RecordHelper.ToDbValue(date.Date));
                object value = store.DataAdapter.SelectCommand.ExecuteScalar();
                if (Convert.IsDBNull(value))
                {
                    return false;
                }
                return Conversions.ToInteger(value) > 0;
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.QueryRootEntriesError(), exception);
            }
        }

        /// <summary>
        /// Same positive-count test using SelectTransferById with the outcome id and day. DBNull
        /// gives false.
        /// </summary>
        public static bool HasEntries(Guid id, DateTime date)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                store.DataAdapter.SelectCommand = store.SelectTransferById;
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.OutcomeIdParameter(), RecordHelper.ToDbValue(id));
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date.Date));
                object value = store.DataAdapter.SelectCommand.ExecuteScalar();
                if (Convert.IsDBNull(value))
                {
                    return false;
                }
                return Conversions.ToInteger(value) > 0;
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.QueryAmountError(), exception);
            }
        }
        #endregion

        #region Работа с данными
        /// <summary>
        /// Returns a detached row with a fresh RegistryId. The row is not in the table until the
        /// caller adds it, as SaveEntry does with AddEntryRow. Other columns keep the typed table's
        /// defaults.
        /// </summary>
        public static CreditorRegistryDataSet.CreditorRow2 CreateEntry(CreditorRegistryDataSet dataSet)
        {
            CreditorRegistryDataSet.CreditorRow2 row = dataSet.Entries.NewEntryRow();
            row.RegistryId = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Inserts the added entries and returns the RegistryId of the first added row. It refuses
        /// when HasNoPrior reports existing root entries for the first entry's AltId. After the
        /// insert and SelectPayments, the entry that was last before the new one's CreatedDate gets
        /// a remark built from the new number and date, if its own remark was empty. It uses the
        /// caller's transaction or its own.
        /// </summary>
        public static Guid InsertEntries(CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    store.Transaction = store.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    store.Transaction = transaction;
                }

                // All three commands used below must be enlisted before any of them runs, so the
                // insert, the payments command and the update of the previous entry commit or roll
                // back together.
                store.DataAdapter.InsertCommand.Transaction = store.Transaction;
                store.DataAdapter.UpdateCommand.Transaction = store.Transaction;
                store.SelectPayments.Transaction = store.Transaction;

                // Entries[0] is the first row of the table whatever its state, and it supplies
                // AltId, CreatedDate and Number for the checks and the remark.
                CreditorRegistryDataSet.CreditorRow2 entry = dataSet.Entries[0];
                if (!HasNoPrior(entry.AltId, store.Transaction))
                {
                    // This plain Exception is caught just below, so the own transaction is rolled
                    // back and the caller receives DataAccessException with InsertEntriesError.
                    throw new Exception(StringTable.PriorEntriesExistMessage());
                }

                // Looked up before the insert, so the new row cannot be among the candidates.
                CreditorRegistryDataSet.CreditorRow2 previous = GetLastEntryBefore(entry.AltId, entry.CreatedDate, store.Transaction);
                string number = string.Empty;
                if (!entry.IsColBNull())
                {
                    number = entry.Number.ToString();
                }

                // Example: Number 12 gives the remark format filled with "12" and CreatedDate as a
                // short date in the current culture. A null number leaves that slot empty.
                string remark = string.Format(StringTable.RemarkFormat(), number, entry.CreatedDate.ToShortDateString());
                entry.SetColkNull();
                // GetChanges returns a copy, so updating the copy leaves the rows in dataSet in
                // the Added state. That is why the added row can still be found in dataSet after
                // the update. If there are no added rows, GetChanges returns null and the update
                // throws.
                store.DataAdapter.Update(dataSet.GetChanges(DataRowState.Added));
                store.SelectPayments.ExecuteNonQuery();
                if (previous != null)
                {
                    // The previous entry's remark is filled only when ColK is null or the text is
                    // blank, so an existing remark is never overwritten.
                    if (previous.IsColkNull() || previous.Remark.Trim().Length == 0)
                    {
                        previous.Remark = remark;
                        GetLastEntryBefore(entry.AltId, entry.CreatedDate, store.Transaction);
                        store.DataAdapter.Update(previous.Table.DataSet.GetChanges(DataRowState.Modified));
                    }
                }

                // Because only the copy was updated, dataSet still reports this row as Added, and
                // Rows[0] is the first added row, whose RegistryId was set by CreateEntry or by
                // the caller.
                var added = (CreditorRegistryDataSet.CreditorRow2)dataSet.Entries.GetChanges(DataRowState.Added).Rows[0];
                if (transaction == null)
                {
                    store.Transaction.Commit();
                }
                return added.RegistryId;
            }
            catch (Exception exception)
            {
                if (transaction == null)
                {
                    // The null-conditional call covers a failure in BeginTransaction itself, when
                    // no transaction was stored.
                    store.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.InsertEntriesError(), exception);
            }
        }

        /// <summary>
        /// Writes the modified rows, then hands the modified entries to TotalsSource.Instance under
        /// the modified-totals key, all inside the caller's transaction or a new ReadCommitted one.
        /// </summary>
        public static void UpdateEntries(CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            HistoryStore store = null;
            try
            {
                store = new HistoryStore(ref DbConnectionManager.Connection);
                if (transaction == null)
                {
                    store.Transaction = store.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    store.Transaction = transaction;
                }

                store.DataAdapter.UpdateCommand.Transaction = store.Transaction;
                store.DataAdapter.Update(dataSet.GetChanges(DataRowState.Modified));
                // Registration happens only after the update succeeds. If Register throws, the own
                // transaction is rolled back together with the update.
                TotalsSource.Instance.Register(dataSet.Entries.GetChanges(DataRowState.Modified), StringTable.ModifiedTotalsKey());
                if (transaction == null)
                {
                    store.Transaction.Commit();
                }
            }
            catch (Exception exception)
            {
                if (transaction == null)
                {
                    // store is null when the HistoryStore constructor itself failed, so both
                    // null-conditional steps are needed before Rollback.
                    store?.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.UpdateEntriesError(), exception);
            }
        }

        /// <summary>
        /// Saves an edit to entry in its own transaction. Unless entry is a chain root (RegistryId
        /// equals ParentId) and split is true, the modified rows are updated in place; a root loses
        /// its links through ClearLinks first. For a split root, a copy of entry is added to
        /// previous's dataset and written by InsertDerivedEntry, and its RegistryId is returned.
        /// Otherwise the result is Guid.Empty.
        /// </summary>
        public static Guid SaveEntry(CreditorRegistryDataSet.CreditorRow2 entry, CreditorRegistryDataSet.CreditorRow2 previous, bool split, CreditorRegistryDataSet dataSet)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            Guid newId = Guid.Empty;
            try
            {
                store.Transaction = store.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                store.DataAdapter.UpdateCommand.Transaction = store.Transaction;
                var changes = (CreditorRegistryDataSet)dataSet.GetChanges(DataRowState.Modified);
                // Any modified row with ColE null stops the save before anything is written. When
                // nothing is modified, GetChanges returns null and the check throws, which also
                // ends in rollback and SaveEntryError.
                if (!AllRowsComplete(changes))
                {
                    throw new Exception(StringTable.IncompleteEntriesMessage());
                }

                if (entry.RegistryId != entry.ParentId || !split)
                {
                    if (entry.RegistryId == entry.ParentId)
                    {
                        ClearLinks(entry);
                    }
                    store.DataAdapter.Update(changes);
                }
                else
                {
                    // The split path also reads and inserts, so the select, insert and payments
                    // commands join the same transaction as the update command.
                    store.DataAdapter.SelectCommand.Transaction = store.Transaction;
                    store.DataAdapter.InsertCommand.Transaction = store.Transaction;
                    store.SelectPayments.Transaction = store.Transaction;
                    var previousDataSet = (CreditorRegistryDataSet)previous.Table.DataSet;
                    CreditorRegistryDataSet.CreditorRow2 newEntry = CreateEntry(previousDataSet);
                    // The copy keeps its own new RegistryId. CopyEntryFields copies data fields
                    // only, not the chain ids.
                    CopyEntryFields(entry, newEntry);
                    // The ParentId of previous is cleared before the copy is added. The later
                    // Modified update inside InsertDerivedEntry writes that change in the same
                    // transaction.
                    previous.SetParentIdNull();
                    previousDataSet.Entries.AddEntryRow(newEntry);
                    ClearLinks(newEntry);
                    InsertDerivedEntry(newEntry, store, previousDataSet, entry);
                    newId = newEntry.RegistryId;
                }

                store.Transaction.Commit();
            }
            catch (Exception exception)
            {
                store.Transaction.Rollback();
                throw new DataAccessException(StringTable.SaveEntryError(), exception);
            }
            return newId;
        }

        /// <summary>
        /// Inserts newEntry with SourceId pointing at source and ColE and ColF nulled. It then
        /// writes any modified rows of the same dataset, runs SelectPayments, and lets RelinkChain
        /// make newEntry the ParentId of every row reached from source. The insert comes first, so
        /// the relinked rows point at a row that already exists.
        /// </summary>
        private static void InsertDerivedEntry(CreditorRegistryDataSet.CreditorRow2 newEntry, HistoryStore store, CreditorRegistryDataSet dataSet, CreditorRegistryDataSet.CreditorRow2 source)
        {
            newEntry.SetColENull();
            newEntry.SourceId = source.RegistryId;
            newEntry.SetColFNull();
            store.DataAdapter.Update(dataSet.GetChanges(DataRowState.Added));
            // GetChanges returns null when no row is Modified, and passing null to Update would
            // throw. The check keeps the split working when nothing besides the new row changed.
            if (dataSet.GetChanges(DataRowState.Modified) != null)
            {
                store.DataAdapter.Update(dataSet.GetChanges(DataRowState.Modified));
            }
            store.SelectPayments.ExecuteNonQuery();
            RelinkChain(newEntry.RegistryId, source, store);
        }

        /// <summary>
        /// Walks back from source along SourceId, reloading each row by id and setting its ParentId
        /// to parentId. Only the first row, which is source itself, also gets OwnerId = parentId
        /// and source's Code (when ColD is set), Total and Balance. The walk stops at a row with
        /// ColE null. Example: C (SourceId B), B (SourceId A), A (ColE null) updates C, then B,
        /// then A.
        /// </summary>
        private static void RelinkChain(Guid parentId, CreditorRegistryDataSet.CreditorRow2 source, HistoryStore store)
        {
            Guid currentId = source.RegistryId;
            bool isFirst = true;
            while (currentId != Guid.Empty)
            {
                var dataSet = new CreditorRegistryDataSet();
                // The parameters are cleared on every pass because the helper below adds a
                // parameter. Without the clear, the command would gain one more history-id
                // parameter per row visited.
                store.DataAdapter.SelectCommand.Parameters.Clear();
                DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.HistIdParameter(), RecordHelper.ToDbValue(currentId));
                store.DataAdapter.Fill(dataSet);
                // Entries[0] throws when an id in the chain has no row. That ends the whole save
                // with rollback in SaveEntry.
                CreditorRegistryDataSet.CreditorRow2 row = dataSet.Entries[0];
                row.ParentId = parentId;
                if (isFirst)
                {
                    row.OwnerId = parentId;
                    if (!source.IsColDNull())
                    {
                        row.Code = source.Code;
                    }
                    row.Total = source.Total;
                    row.Balance = source.Balance;
                    isFirst = false;
                }

                // Each row is written as soon as it changes, so the next pass reloads from the
                // database inside the same transaction.
                store.DataAdapter.Update(dataSet.GetChanges(DataRowState.Modified));
                if (row.IsColeNull())
                {
                    currentId = Guid.Empty;
                }
                else
                {
                    currentId = row.SourceId;
                }
            }
        }

        /// <summary>
        /// Runs SelectTransferByOutcome as a non-query for one outcome id, inside the caller's
        /// transaction. Errors are not wrapped here and reach the caller as thrown. The parameter
        /// is set through SetParameterValue, so it must already exist on the command.
        /// </summary>
        public static void DeleteByKey(Guid id, IDbTransaction transaction)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            store.Transaction = transaction;
            store.SelectTransferByOutcome.Transaction = transaction;
            SetParameterValue(store.SelectTransferByOutcome, StringTable.OutcomeIdParameter(), RecordHelper.ToDbValue(id));
            store.SelectTransferByOutcome.ExecuteNonQuery();
        }

        /// <summary>
        /// Runs SelectPaymentsByHist once for each id returned by ListGuids, reusing one prepared
        /// command and changing only the history-id value. An empty list runs nothing. ListGuids is
        /// called before the try block, so its own DataAccessException passes through without a
        /// second wrap.
        /// </summary>
        public static void DeleteEntriesByIds(Guid id, IDbTransaction transaction)
        {
            List<Guid> ids = ListGuids(id, transaction);
            try
            {
                IDbCommand command = new HistoryStore(ref DbConnectionManager.Connection).SelectPaymentsByHist;
                command.Transaction = transaction;
                command.Prepare();
                using (command)
                {
                    foreach (Guid entryId in ids)
                    {
                        SetParameterValue(command, StringTable.HistIdParameter(), entryId);
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.DeleteEntriesError(), exception);
            }
        }

        /// <summary>
        /// Chooses the fill by the account data for id. With at least two transactions and a Note
        /// on the first, it runs DeleteCommand bound to the first two transaction ids. Otherwise,
        /// for example with a single transaction or a first transaction without a Note, it runs
        /// UpdateCommand bound to id. The account load runs outside any transaction.
        /// </summary>
        public static void FillLinked(Guid id, CreditorRegistryDataSet dataSet)
        {
            try
            {
                var store = new HistoryStore(ref DbConnectionManager.Connection);
                AccountDataSet accounts = AccountRepository2.LoadByGuid(id, null);
                if (accounts.Transactions.Count > 1 && !accounts.Transactions[0].IsNoteNull())
                {
                    store.DataAdapter.SelectCommand = store.DeleteCommand;
                    DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.FirstTransactionParameter(), RecordHelper.ToDbValue(accounts.Transactions[0].TransactionId));
                    DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.SecondTransactionParameter(), RecordHelper.ToDbValue(accounts.Transactions[1].TransactionId));
                }
                else
                {
                    store.DataAdapter.SelectCommand = store.UpdateCommand;
                    DbAdapterHelper.AddValueParameter(store.DataAdapter.SelectCommand, StringTable.OutcomeInfoIdParameter(), RecordHelper.ToDbValue(id));
                }
                store.DataAdapter.Fill(dataSet);
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.FillLinkedError(), exception);
            }
        }

        /// <summary>
        /// Runs ClearOutcomeId for one outcome-info id in the caller's transaction or in its own
        /// ReadCommitted one, committing only the transaction it began.
        /// </summary>
        public static void RemoveRecord(Guid id, IDbTransaction transaction = null)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    store.Transaction = store.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    store.Transaction = transaction;
                }

                store.ClearOutcomeId.Transaction = store.Transaction;
                SetParameterValue(store.ClearOutcomeId, StringTable.OutcomeInfoIdParameter(), RecordHelper.ToDbValue(id));
                store.ClearOutcomeId.ExecuteNonQuery();
                if (transaction == null)
                {
                    store.Transaction.Commit();
                }
            }
            catch (Exception exception)
            {
                if (transaction == null)
                {
                    store.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.ClearOutcomeError(), exception);
            }
        }

        /// <summary>
        /// Same as RemoveRecord, but it executes the store's own SelectCommand as a non-query, not
        /// the adapter's SelectCommand.
        /// </summary>
        public static void RemoveRecordAlt(Guid id, IDbTransaction transaction = null)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    store.Transaction = store.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    store.Transaction = transaction;
                }

                store.SelectCommand.Transaction = store.Transaction;
                SetParameterValue(store.SelectCommand, StringTable.OutcomeInfoIdParameter(), RecordHelper.ToDbValue(id));
                store.SelectCommand.ExecuteNonQuery();
                if (transaction == null)
                {
                    store.Transaction.Commit();
                }
            }
            catch (Exception exception)
            {
                if (transaction == null)
                {
                    store.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.RemoveRecordError(), exception);
            }
        }

        /// <summary>
        /// Sets the outcome-info id on the row with the given history id in a new ReadCommitted
        /// transaction. The parameters are added before the transaction begins, and Rollback is
        /// attempted only when BeginTransaction succeeded.
        /// </summary>
        public static void UpdateLinks(Guid outcomeId, Guid historyId)
        {
            IDbTransaction transaction = null;
            try
            {
                var store = new HistoryStore(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(store.UpdateOutcomeIdByHistId, StringTable.OutcomeInfoIdParameter(), outcomeId);
                DbAdapterHelper.AddValueParameter(store.UpdateOutcomeIdByHistId, StringTable.HistIdParameter(), historyId);
                transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                store.UpdateOutcomeIdByHistId.Transaction = transaction;
                store.UpdateOutcomeIdByHistId.ExecuteNonQuery();
                transaction.Commit();
            }
            catch (Exception exception)
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw new DataAccessException(StringTable.UpdateLinksError(), exception);
            }
        }

        /// <summary>
        /// Pushes every inserted or modified row of dataSet through UpdateOutcomeIdByHistId in one
        /// transaction. That command is installed as both the adapter's update and insert command,
        /// so both kinds of row run the same statement with values taken per row.
        /// </summary>
        public static void ApplyCommands(CreditorRegistryDataSet dataSet)
        {
            IDbTransaction transaction = null;
            try
            {
                var store = new HistoryStore(ref DbConnectionManager.Connection);
                transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                store.UpdateOutcomeIdByHistId.Transaction = transaction;
                DbAdapterHelper.AddSizedParameter(store.UpdateOutcomeIdByHistId, StringTable.OutcomeInfoIdParameter(), DbType.Guid, 0, StringTable.OutcomeIdSourceColumn());
                DbAdapterHelper.AddSizedParameter(store.UpdateOutcomeIdByHistId, StringTable.HistIdParameter(), DbType.Guid, 0, StringTable.HistIdKey());
                store.DataAdapter.UpdateCommand = store.UpdateOutcomeIdByHistId;
                store.DataAdapter.InsertCommand = store.UpdateOutcomeIdByHistId;
                store.DataAdapter.Update(dataSet);
                transaction.Commit();
            }
            catch (Exception exception)
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw new DataAccessException(StringTable.UpdateLinksError(), exception);
            }
        }

        /// <summary>
        /// Wraps SetDateInTransaction in its own ReadCommitted transaction. Failures from the inner
        /// call already arrive as DataAccessException and are wrapped once more with the same
        /// SetDateError message.
        /// </summary>
        public static void SetDate(Guid id, DateTime date)
        {
            IDbTransaction transaction = null;
            try
            {
                transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                SetDateInTransaction(id, date, transaction);
                transaction.Commit();
            }
            catch (Exception exception)
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw new DataAccessException(StringTable.SetDateError(), exception);
            }
        }

        /// <summary>
        /// Runs UpdateDatePaidByOutcomeIdInfo in the caller's transaction and never commits. The
        /// full date, including its time of day, is bound as given.
        /// </summary>
        public static void SetDateInTransaction(Guid id, DateTime date, IDbTransaction transaction)
        {
            try
            {
                var store = new HistoryStore(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(store.UpdateDatePaidByOutcomeIdInfo, StringTable.DatePaidParameter(), date);
                DbAdapterHelper.AddValueParameter(store.UpdateDatePaidByOutcomeIdInfo, StringTable.OutcomeInfoIdParameter(), id);
                store.UpdateDatePaidByOutcomeIdInfo.Transaction = transaction;
                store.UpdateDatePaidByOutcomeIdInfo.ExecuteNonQuery();
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.SetDateError(), exception);
            }
        }

        /// <summary>
        /// Writes amount to the paid-sum column of one history row in a new ReadCommitted
        /// transaction, committing on success and rolling back on failure. The catch checks store
        /// for null because the constructor may fail before any transaction exists.
        /// </summary>
        public static void SetAmount(Guid id, double amount)
        {
            HistoryStore store = null;
            try
            {
                store = new HistoryStore(ref DbConnectionManager.Connection);
                store.Transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                DbAdapterHelper.AddValueParameter(store.UpdateSumPaidByHistId, StringTable.SumPaidParameter(), amount);
                DbAdapterHelper.AddValueParameter(store.UpdateSumPaidByHistId, StringTable.HistIdParameter(), id);
                store.UpdateSumPaidByHistId.Transaction = store.Transaction;
                store.UpdateSumPaidByHistId.ExecuteNonQuery();
                store.Transaction.Commit();
            }
            catch (Exception exception)
            {
                if (store != null)
                {
                    store.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.SetAmountError(), exception);
            }
        }

        /// <summary>
        /// Returns true when every row in Entries has ColE set. An empty table also returns true.
        /// SaveEntry uses this to stop before writing.
        /// </summary>
        private static bool AllRowsComplete(CreditorRegistryDataSet dataSet)
        {
            foreach (CreditorRegistryDataSet.CreditorRow2 row in dataSet.Entries)
            {
                if (row.IsColENull())
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Returns true when id's registry is not of the kind accepted by IsCodeOneHundred.
        /// Otherwise it gathers root entries (ParentId equals RegistryId) stored for the registry's
        /// Identifier, plus, when a SupplierId is set, supplier entries from other profiles. It
        /// returns true only when that set is empty. InsertEntries refuses to insert when this is
        /// false.
        /// </summary>
        public static bool HasNoPrior(Guid id, IDbTransaction transaction = null)
        {
            var dataSet = new CreditorRegistryDataSet();
            AmountQueries.FillLogged(id, dataSet, transaction, null);
            CreditorRegistryDataSet.CreditorRegistryRow record = dataSet.Registries[0];
            if (record == null)
            {
                return true;
            }

            if (!AmountQueries.IsCodeOneHundred((long)record.StatusCode))
            {
                return true;
            }

            // The entries are loaded into the same dataset that holds the registry row, and
            // MaxValue.Date reaches the latest stored day.
            FillByGuidAndDate(record.Identifier, DateTime.MaxValue.Date, dataSet, transaction);
            List<CreditorRegistryDataSet.CreditorRow2> roots = dataSet.Entries.Where(row => row.ParentId == row.RegistryId).ToList();
            if (!record.IsColumn45Null())
            {
                Guid supplierId = record.SupplierId;
                var related = new CreditorRegistryDataSet();
                FillByGuidAndDateAlt(supplierId, DateTime.MaxValue.Date, related, transaction);
                roots.AddRange(related.Entries.Where(row => row.Id == supplierId && row.AltId != id));
            }
            return roots.Count == 0;
        }

        /// <summary>
        /// Copies data fields onto a row made by CreateEntry. The target keeps its own RegistryId,
        /// and ParentId and SourceId are left for InsertDerivedEntry and RelinkChain. Number is
        /// copied only when present, and ParentId2 only when ParentId is set and ParentId2 is not
        /// Guid.Empty.
        /// </summary>
        private static void CopyEntryFields(CreditorRegistryDataSet.CreditorRow2 source, CreditorRegistryDataSet.CreditorRow2 target)
        {
            target.AltId = source.AltId;
            target.CreatedDate = source.CreatedDate;
            target.ModifiedDate = source.ModifiedDate;
            target.Name = source.Name;
            target.Amount = source.Amount;
            if (!source.IsColBNull())
            {
                target.Number = source.Number;
            }
            if (!source.IsParentIdNull() && source.ParentId2 != Guid.Empty)
            {
                target.ParentId2 = source.ParentId2;
            }
        }

        /// <summary>
        /// Nulls ColJ and ColF. SaveEntry applies this to a root before an in-place update and to
        /// the split copy before it is inserted.
        /// </summary>
        private static void ClearLinks(CreditorRegistryDataSet.CreditorRow2 entry)
        {
            entry.SetColJNull();
            entry.SetColfNull();
        }

        /// <summary>
        /// Deletes one entry in its own transaction while keeping its chain connected. A root with
        /// ColE set first runs SelectPaymentsByClaim and SelectRootByHistId for its ParentId. A
        /// non-root bridges its neighbours first: for B with SourceId A and OwnerId C, A gets
        /// OwnerId C and C gets SourceId A, or C gets ColE nulled when B had none.
        /// </summary>
        public static void DeleteWithChildren(Guid id)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                // The transaction uses the provider's default isolation level, unlike the
                // ReadCommitted transactions elsewhere. The delete, select and root commands are
                // enlisted before the first read.
                store.Transaction = store.Connection.BeginTransaction();
                ((AdapterBase)store).DeleteCommand.Transaction = store.Transaction;
                ((AdapterBase)store).SelectCommand.Transaction = store.Transaction;
                store.SelectRootByHistId.Transaction = store.Transaction;
                var dataSet = new CreditorRegistryDataSet();
                CreditorRegistryDataSet neighbours;
                // Read inside the new transaction. Entries[0] throws when id has no row, which
                // rolls the transaction back.
                FillByGuid(id, dataSet, store.Transaction);
                CreditorRegistryDataSet.CreditorRow2 entry = dataSet.Entries[0];
                if (entry.RegistryId == entry.ParentId)
                {
                    if (!entry.IsColeNull())
                    {
                        store.SelectPaymentsByClaim.Transaction = store.Transaction;
                        SetParameterValue(store.SelectPaymentsByClaim, StringTable.RootParameter(), RecordHelper.ToDbValue(entry.ParentId));
                        store.SelectPaymentsByClaim.ExecuteNonQuery();
                        SetParameterValue(store.SelectRootByHistId, StringTable.RootParameter(), RecordHelper.ToDbValue(entry.ParentId));
                        store.SelectRootByHistId.ExecuteNonQuery();
                    }
                    DeleteHistoryRow(store, id);
                }
                else
                {
                    ((AdapterBase)store).UpdateCommand.Transaction = store.Transaction;
                    if (!entry.IsColeNull())
                    {
                        neighbours = new CreditorRegistryDataSet();
                        FillByGuid(entry.SourceId, neighbours, store.Transaction);
                        // The row before the deleted one takes over the deleted entry's OwnerId,
                        // so it now points past the gap.
                        neighbours.Entries[0].OwnerId = entry.OwnerId;
                        store.DataAdapter.Update(neighbours.GetChanges(DataRowState.Modified));
                    }

                    neighbours = new CreditorRegistryDataSet();
                    // neighbours is refilled with the row at OwnerId. Entries[0] throws when the
                    // deleted entry's OwnerId has no stored row.
                    FillByGuid(entry.OwnerId, neighbours, store.Transaction);
                    if (entry.IsColeNull())
                    {
                        neighbours.Entries[0].SetColeNull();
                    }
                    else
                    {
                        neighbours.Entries[0].SourceId = entry.SourceId;
                    }
                    store.DataAdapter.Update(neighbours.GetChanges(DataRowState.Modified));
                    DeleteHistoryRow(store, id);
                }
                store.Transaction.Commit();
            }
            catch (Exception exception)
            {
                store.Transaction.Rollback();
                throw new DataAccessException(StringTable.DeleteEntryError(), exception);
            }
        }

        /// <summary>
        /// Executes the adapter's DeleteCommand for one history id. It relies on the caller having
        /// already enlisted that command in the transaction, as DeleteWithChildren does.
        /// </summary>
        private static void DeleteHistoryRow(HistoryStore store, Guid id)
        {
            SetParameterValue(((AdapterBase)store).DeleteCommand, StringTable.HistIdKey(), RecordHelper.ToDbValue(id));
            ((AdapterBase)store).DeleteCommand.ExecuteNonQuery();
        }

        /// <summary>
        /// Runs two outcome commands in a fixed order, SelectPaymentsByOutcome and then
        /// SelectOutcomeByFlag, both with the same outcome id. They share one transaction, so the
        /// pair commits or rolls back together.
        /// </summary>
        public static void DeleteWithTransaction(Guid id, IDbTransaction transaction = null)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    store.Transaction = store.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    store.Transaction = transaction;
                }

                store.SelectPaymentsByOutcome.Transaction = store.Transaction;
                SetParameterValue(store.SelectPaymentsByOutcome, StringTable.OutcomeIdParameter(), RecordHelper.ToDbValue(id));
                store.SelectPaymentsByOutcome.ExecuteNonQuery();
                store.SelectOutcomeByFlag.Transaction = store.Transaction;
                SetParameterValue(store.SelectOutcomeByFlag, StringTable.OutcomeIdParameter(), RecordHelper.ToDbValue(id));
                store.SelectOutcomeByFlag.ExecuteNonQuery();
                if (transaction == null)
                {
                    store.Transaction.Commit();
                }
            }
            catch (Exception exception)
            {
                if (transaction == null)
                {
                    store.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.DeleteOutcomeError(), exception);
            }
        }

        /// <summary>
        /// Returns the row named by entry's SourceId, or null when ColE is null. The load runs
        /// outside any transaction, and Entries[0] throws when that id has no stored row.
        /// </summary>
        public static CreditorRegistryDataSet.CreditorRow2 GetPrevious(CreditorRegistryDataSet.CreditorRow2 entry)
        {
            if (entry.IsColeNull())
            {
                return null;
            }

            var dataSet = new CreditorRegistryDataSet();
            FillByGuid(entry.SourceId, dataSet, null);
            return dataSet.Entries[0];
        }

        /// <summary>
        /// Returns the row named by entry's OwnerId, or null when ColF is null. Like GetPrevious,
        /// it reads outside any transaction and throws when the row is missing.
        /// </summary>
        public static CreditorRegistryDataSet.CreditorRow2 GetNext(CreditorRegistryDataSet.CreditorRow2 entry)
        {
            if (entry.IsColFNull())
            {
                return null;
            }

            var dataSet = new CreditorRegistryDataSet();
            FillByGuid(entry.OwnerId, dataSet, null);
            return dataSet.Entries[0];
        }

        /// <summary>
        /// With useOwnDate true, the result is entry's own CreatedDate cut to midnight. Otherwise
        /// it is the CreatedDate of the previous chain row, cut the same way. When the needed row
        /// or its date is missing, the result is DateTime.MinValue.
        /// </summary>
        public static DateTime GetStartDate(CreditorRegistryDataSet.CreditorRow2 entry, bool useOwnDate)
        {
            if (useOwnDate)
            {
                if (entry.IsColCNull())
                {
                    return DateTime.MinValue;
                }
                return entry.CreatedDate.Date;
            }

            CreditorRegistryDataSet.CreditorRow2 previous = GetPrevious(entry);
            if (previous == null || previous.IsColCNull())
            {
                return DateTime.MinValue;
            }
            return previous.CreatedDate.Date;
        }

        /// <summary>
        /// Returns the next chain row's CreatedDate with its time of day kept, unlike GetStartDate.
        /// DateTime.MaxValue means no next row or no date, which leaves the range open-ended.
        /// </summary>
        public static DateTime GetEndDate(CreditorRegistryDataSet.CreditorRow2 entry)
        {
            CreditorRegistryDataSet.CreditorRow2 next = GetNext(entry);
            if (next == null || next.IsColCNull())
            {
                return DateTime.MaxValue;
            }
            return next.CreatedDate;
        }

        /// <summary>
        /// Writes added, then modified, then deleted entry rows, each only when that state has
        /// rows, in the caller's transaction or its own. The null checks matter because GetChanges
        /// returns null for a state with no rows. All three adapter commands are enlisted before
        /// the first write.
        /// </summary>
        public static void SaveChanges(CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var store = new HistoryStore(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    store.Transaction = store.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    store.Transaction = transaction;
                }

                store.DataAdapter.InsertCommand.Transaction = store.Transaction;
                store.DataAdapter.UpdateCommand.Transaction = store.Transaction;
                store.DataAdapter.DeleteCommand.Transaction = store.Transaction;
                if (dataSet.Entries.GetChanges(DataRowState.Added) != null)
                {
                    DbAdapterHelper.UpdateTable(store.DataAdapter, dataSet.Entries.GetChanges(DataRowState.Added));
                }
                if (dataSet.Entries.GetChanges(DataRowState.Modified) != null)
                {
                    DbAdapterHelper.UpdateTable(store.DataAdapter, dataSet.Entries.GetChanges(DataRowState.Modified));
                }
                if (dataSet.Entries.GetChanges(DataRowState.Deleted) != null)
                {
                    DbAdapterHelper.UpdateTable(store.DataAdapter, dataSet.Entries.GetChanges(DataRowState.Deleted));
                }

                if (transaction == null)
                {
                    store.Transaction.Commit();
                }
            }
            catch (Exception exception)
            {
                if (transaction == null)
                {
                    store.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.SaveChangesError(), exception);
            }
        }

        /// <summary>
        /// Sets IsActive on every entry. Rows without ParentId are active. Rows with one take
        /// IsPosted from the first account transaction loaded for ParentId2, and are active when
        /// there is none. This makes one AccountRepository2 load per linked row. A null or empty
        /// dataset is left as it is.
        /// </summary>
        public static void RefreshMarks(CreditorRegistryDataSet dataSet)
        {
            if (dataSet != null && dataSet.Entries.Any())
            {
                foreach (CreditorRegistryDataSet.CreditorRow2 row in dataSet.Entries)
                {
                    if (row.IsParentIdNull())
                    {
                        row.IsActive = true;
                    }
                    else
                    {
                        AccountDataSet accounts = AccountRepository2.LoadByGuid(row.ParentId2, null);
                        if (accounts.Transactions.Any())
                        {
                            row.IsActive = accounts.Transactions[0].IsPosted;
                        }
                        else
                        {
                            row.IsActive = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reports whether the outcome lookup for id returns a count above zero. Null (no rows) and
        /// DBNull both give false. The command from CreateOutcomeLookup is disposed afterwards.
        /// </summary>
        public static bool Exists(Guid id)
        {
            try
            {
                var store = new HistoryStore(ref DbConnectionManager.Connection);
                IDbCommand command = store.CreateOutcomeLookup(id);
                using (command)
                {
                    object value = command.ExecuteScalar();
                    if (value != null && value != DBNull.Value)
                    {
                        return Conversions.ToInteger(value) > 0;
                    }
                    return false;
                }
            }
            catch (Exception exception)
            {
                throw new DataAccessException(StringTable.ExistsError(), exception);
            }
        }

        /// <summary>
        /// Assigns value through VisualBasic late binding to the property named by
        /// StringTable.ValuePropertyName on the parameter found by parameterName. The parameter
        /// must already exist on the command; this only changes its value, so calling it again on a
        /// reused command, as DeleteEntriesByIds does, never adds parameters.
        /// </summary>
        private static void SetParameterValue(IDbCommand command, string parameterName, object value)
        {
            NewLateBinding.LateSetComplex(command.Parameters[parameterName], null, StringTable.ValuePropertyName(), new object[] { value }, null, null, false, true);
        }
        #endregion
    }
}
