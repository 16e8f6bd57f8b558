/*
 * Loads and saves CreditorAccountRow records of CreditorRegistryDataSet through a Z built on
 * DbConnectionManager.Connection, with each static method creating its own Z. The Fill methods
 * choose a select command on the Z, bind one or three parameters, and fill the caller's data set,
 * joining a caller's transaction when one is given. Rows are linked: ContactId points from a new
 * version to the row it replaced, BranchId points back from that row to the newer one, and OwnerId
 * is rewritten along the chain when a version is added. UpdateRecord, InsertVersion and
 * RelinkChain add a version and rewrite those links, while DeleteCascade unlinks a row from its
 * neighbours before deleting it. Methods that open their own transaction commit or roll it back
 * themselves; DeleteRecordById, DeleteLinkRows and ExecuteForEachId use the caller's transaction,
 * leave commit to the caller, and let exceptions pass through unwrapped.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.InteropServices;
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
    public class DataGateway
    {
        static ILog Log = LogManager.GetLogger(typeof(DataGateway));
        /// <summary>
        /// Unlike the other Fill methods, this one keeps whatever select command Z starts with and
        /// binds id under the StringTable.aHz() name, the same name RelinkChain uses on that
        /// command. Rows are filled into the caller's dataSet rather than a new one. DeleteCascade
        /// and GetParent rely on it to load a single row and read b[0].
        /// </summary>
        public static void FillById(Guid id, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            try
            {
                // The transaction is attached only when passed, so DeleteCascade can read rows
                // inside its own open transaction.
                if (transaction != null)
                {
                    adapters.DataAdapter.SelectCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddValueParameter(adapters.DataAdapter.SelectCommand, StringTable.aHz(), RecordHelper.ToDbValue(id));
                adapters.DataAdapter.Fill(dataSet);
            }
            catch (Exception ex)
            {
                // The exception is recorded in the Visual Basic runtime error state and then
                // passed, with a message from StringTable, to a DataAccessException that is thrown
                // to the caller; every wrapping catch in this class does the same.
                ProjectData.SetProjectError(ex);
                var error = ex;
                throw new DataAccessException(StringTable.ahA(), error);
            }
        }

        /// <summary>
        /// Switches the adapter to command B and binds id under the StringTable.aFO() name, which
        /// GetById, DeleteRecordById and DeleteLinkRows also use.
        /// </summary>
        public static void FillByIdAlternate(Guid id, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            try
            {
                adapters.DataAdapter.SelectCommand = adapters.B;
                if (transaction != null)
                {
                    adapters.DataAdapter.SelectCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddValueParameter(adapters.DataAdapter.SelectCommand, StringTable.aFO(), RecordHelper.ToDbValue(id));
                adapters.DataAdapter.Fill(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var error = ex;
                throw new DataAccessException(StringTable.aha(), error);
            }
        }

        /// <summary>
        /// Takes no transaction, so the command h always runs on the shared connection without one,
        /// and the result is a newly created data set rather than one the caller supplies.
        /// </summary>
        public static CreditorRegistryDataSet GetById(Guid id)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            try
            {
                adapters.DataAdapter.SelectCommand = adapters.h;
                DbAdapterHelper.AddValueParameter(adapters.DataAdapter.SelectCommand, StringTable.aFO(), RecordHelper.ToDbValue(id));
                CreditorRegistryDataSet result = new CreditorRegistryDataSet();
                adapters.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var error = ex;
                throw new DataAccessException(StringTable.ahB(), error);
            }
        }

        /// <summary>
        /// Binds the owner key under the StringTable.agG() name on command b, loading the rows
        /// selected by that key.
        /// </summary>
        public static void FillByOwner(Guid ownerId, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            try
            {
                adapters.DataAdapter.SelectCommand = adapters.b;
                if (transaction != null)
                {
                    adapters.DataAdapter.SelectCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddValueParameter(adapters.DataAdapter.SelectCommand, StringTable.agG(), RecordHelper.ToDbValue(ownerId));
                adapters.DataAdapter.Fill(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var error = ex;
                throw new DataAccessException(StringTable.ahb(), error);
            }
        }

        /// <summary>
        /// Only the day part of date is bound, so a value at 15:30 is sent as midnight of the same
        /// day and the time never reaches command C.
        /// </summary>
        public static void FillByDate(DateTime date, CreditorRegistryDataSet dataSet)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            try
            {
                adapters.DataAdapter.SelectCommand = adapters.C;
                DbAdapterHelper.AddValueParameter(adapters.DataAdapter.SelectCommand, StringTable.aFC(), RecordHelper.ToDbValue(date.Date));
                adapters.DataAdapter.Fill(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var error = ex;
                throw new DataAccessException(StringTable.ahC(), error);
            }
        }

        /// <summary>
        /// Uses command D with the StringTable.LocalText649() parameter name, the same name
        /// GetNextNumber and FillByRange use for latestKey.
        /// </summary>
        public static void FillByGuidKey(Guid key, CreditorRegistryDataSet dataSet)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            try
            {
                adapters.DataAdapter.SelectCommand = adapters.D;
                DbAdapterHelper.AddValueParameter(adapters.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(key));
                adapters.DataAdapter.Fill(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var error = ex;
                throw new DataAccessException(StringTable.ahc(), error);
            }
        }

        /// <summary>
        /// Returns one more than the value the chosen command yields, 1 when that value is DBNull
        /// or cannot be converted, and -1 when AmountQueries.TryGetLatest finds nothing. For
        /// example, a scalar of 41 gives 42.
        /// </summary>
        public static long GetNextNumber(Guid id, IDbTransaction transaction = null)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            try
            {
                var latestKey = Guid.Empty;
                long firstCode = -1, secondCode = -1;
                var useAlternate = false;
                var linkedKey = new Guid();
                // TryGetLatest fills the key, both codes and the useAlternate flag by reference. A
                // false result ends the method with -1, which callers can tell apart from the 1
                // used for "no previous number".
                if (!AmountQueries.TryGetLatest(id, ref latestKey, ref firstCode, ref secondCode, ref useAlternate, transaction, ref linkedKey))
                {
                    return -1;
                }
                // useAlternate chooses command E over d, but both get the same three parameters
                // below.
                if (useAlternate)
                {
                    adapters.DataAdapter.SelectCommand = adapters.E;
                }
                else
                {
                    adapters.DataAdapter.SelectCommand = adapters.d;
                }
                if (transaction != null)
                {
                    adapters.DataAdapter.SelectCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddValueParameter(adapters.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(latestKey));
                DbAdapterHelper.AddValueParameter(adapters.DataAdapter.SelectCommand, StringTable.yQ(), RecordHelper.ToDbValue(firstCode));
                DbAdapterHelper.AddValueParameter(adapters.DataAdapter.SelectCommand, StringTable.yq(), RecordHelper.ToDbValue(secondCode));
                // ExecuteScalar runs the select command directly instead of through Fill, and
                // reads the first column of the first row.
                var scalar = adapters.DataAdapter.SelectCommand.ExecuteScalar();
                // Handles conversion separately from the outer try: a value that will not convert,
                // or long.MaxValue whose checked increment overflows, falls through to return 1
                // instead of raising DataAccessException.
                try
                {
                    if (Information.IsDBNull(scalar))
                    {
                        return 1;
                    }
                    else
                    {
                        return checked(Conversions.ToLong(scalar) + 1);
                    }
                }
                catch (Exception conversionError)
                {
                    ProjectData.SetProjectError(conversionError);
                    ProjectData.ClearProjectError();
                    return 1;
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var error = ex;
                throw new DataAccessException(StringTable.afE(), error);
            }
        }

        /// <summary>
        /// Uses the same TryGetLatest lookup and the same three parameters as GetNextNumber, but
        /// always command c. If the lookup fails, it returns without touching dataSet and without
        /// raising an error.
        /// </summary>
        public static void FillByRange(Guid id, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            try
            {
                var latestKey = Guid.Empty;
                long firstCode = -1, secondCode = -1;
                var useAlternate = false;
                var linkedKey = new Guid();
                if (!AmountQueries.TryGetLatest(id, ref latestKey, ref firstCode, ref secondCode, ref useAlternate, transaction, ref linkedKey))
                {
                    return;
                }
                adapters.DataAdapter.SelectCommand = adapters.c;
                if (transaction != null)
                {
                    adapters.DataAdapter.SelectCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddValueParameter(adapters.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(latestKey));
                DbAdapterHelper.AddValueParameter(adapters.DataAdapter.SelectCommand, StringTable.yQ(), RecordHelper.ToDbValue(firstCode));
                DbAdapterHelper.AddValueParameter(adapters.DataAdapter.SelectCommand, StringTable.yq(), RecordHelper.ToDbValue(secondCode));
                adapters.DataAdapter.Fill(dataSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var error = ex;
                throw new DataAccessException(StringTable.ahD(), error);
            }
        }

        /// <summary>
        /// Builds a row through dataSet.b.K() and gives it a fresh Guid key. The row is not added
        /// to a table here; UpdateRecord calls targetDataSet.b.A on it right after.
        /// </summary>
        public static CreditorRegistryDataSet.CreditorAccountRow CreateRecord(CreditorRegistryDataSet dataSet)
        {
            var row = dataSet.b.K();
            row.Key = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Runs the insert and command e in one ReadCommitted transaction and returns the key of
        /// the first added row in table b. Any failure rolls both back.
        /// </summary>
        public static Guid InsertRecord(CreditorRegistryDataSet dataSet)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            try
            {
                adapters.Transaction = adapters.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapters.DataAdapter.InsertCommand.Transaction = adapters.Transaction;
                adapters.e.Transaction = adapters.Transaction;
                // The key is read before Update, from the first added row of b. If there are no
                // added rows, GetChanges returns null, and the resulting exception is rolled back
                // and wrapped.
                var addedRow = (CreditorRegistryDataSet.CreditorAccountRow)dataSet.b.GetChanges(DataRowState.Added).Rows[0];
                // Update works on the copy returned by GetChanges, so rows in the caller's dataSet
                // keep their Added state after commit.
                adapters.DataAdapter.Update(dataSet.GetChanges(DataRowState.Added));
                adapters.e.ExecuteNonQuery();
                adapters.Transaction.Commit();
                return addedRow.Key;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var error = ex;
                adapters.Transaction.Rollback();
                throw new DataAccessException(StringTable.ahd(), error);
            }
        }

        /// <summary>
        /// Saves modified rows in one transaction. It returns Guid.Empty for a plain update, or the
        /// key of a new version row when asNewVersion is set on a row whose Key equals its OwnerId.
        /// tableRow is used only to find the data set that receives the new row.
        /// </summary>
        public static Guid UpdateRecord(CreditorRegistryDataSet.CreditorAccountRow row, CreditorRegistryDataSet.CreditorAccountRow tableRow, bool asNewVersion, CreditorRegistryDataSet dataSet)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            Guid newKey = new Guid();
            try
            {
                adapters.Transaction = adapters.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // The update command joins the transaction before the branch, because RelinkChain
                // also saves through it in the versioning path.
                adapters.DataAdapter.UpdateCommand.Transaction = adapters.Transaction;
                var changes = (CreditorRegistryDataSet)dataSet.GetChanges(DataRowState.Modified);
                // Every modified row must have Column5 set, otherwise the whole update is rolled
                // back. If no rows are modified, changes is null and the check fails with an
                // exception that is wrapped the same way.
                if (!HasAllColumn5(changes))
                {
                    throw new Exception(StringTable.aHo());
                }

                // Only a row that is its own owner can start a new version; any other row, or
                // asNewVersion false, is saved in place.
                if (row.Key != row.OwnerId || !asNewVersion)
                {
                    adapters.DataAdapter.Update(changes);
                }
                else
                {
                    adapters.DataAdapter.SelectCommand.Transaction = adapters.Transaction;
                    adapters.DataAdapter.InsertCommand.Transaction = adapters.Transaction;
                    adapters.e.Transaction = adapters.Transaction;
                    // The new row goes into tableRow's data set, not into dataSet, so
                    // InsertVersion inserts only the rows added there.
                    var targetDataSet = (CreditorRegistryDataSet)tableRow.Table.DataSet;
                    var newRow = CreateRecord(targetDataSet);
                    CopyFields(row, newRow);
                    targetDataSet.b.A(newRow);
                    InsertVersion(newRow, adapters, targetDataSet, row);
                    newKey = newRow.Key;
                }
                adapters.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var error = ex;
                adapters.Transaction.Rollback();
                throw new DataAccessException(StringTable.aaa(), error);
            }

            // newKey stays Guid.Empty unless the versioning branch ran.
            return newKey;
        }

        /// <summary>
        /// Runs command H with id bound under the StringTable.aFO() name inside the caller's
        /// transaction. It has no catch, so errors reach the caller as they are.
        /// </summary>
        public static void DeleteRecordById(Guid id, IDbTransaction transaction)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            adapters.Transaction = transaction;
            adapters.H.Transaction = transaction;
            // The parameter is set through late binding; the member assigned is named by
            // StringTable.ua().
            NewLateBinding.LateSetComplex(adapters.H.Parameters[StringTable.aFO()], null, StringTable.ua(), new object[] { RecordHelper.ToDbValue(id) }, null, null, false, true);
            adapters.H.ExecuteNonQuery();
        }

        /// <summary>
        /// Copies only RefKey, Date, Code, Balance and, when present, Number. Key, OwnerId and the
        /// link columns of target are left for InsertVersion to set.
        /// </summary>
        private static void CopyFields(CreditorRegistryDataSet.CreditorAccountRow source, CreditorRegistryDataSet.CreditorAccountRow target)
        {
            target.RefKey = source.RefKey;
            target.Date = source.Date;
            target.Code = source.Code;
            target.Balance = source.Balance;
            if (!source.IsNumberNull())
            {
                target.Number = source.Number;
            }
        }

        /// <summary>
        /// Returns false at the first row in table b with Column5 null. An empty table gives true.
        /// </summary>
        private static bool HasAllColumn5(CreditorRegistryDataSet dataSet)
        {
            foreach (var row in dataSet.b)
            {
                if (row.IsColumn5Null())
                {
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// Clears Column5 and Column7 on the new row, points its ContactId at the row it replaces,
        /// inserts it and runs command e. It then hands the chain to RelinkChain, all within the
        /// transaction set on adapters.
        /// </summary>
        private static void InsertVersion(CreditorRegistryDataSet.CreditorAccountRow newRow, Z adapters, CreditorRegistryDataSet dataSet, CreditorRegistryDataSet.CreditorAccountRow previousRow)
        {
            newRow.SetColumn5Null();
            newRow.ContactId = previousRow.Key;
            newRow.SetColumn7Null();
            adapters.DataAdapter.Update(dataSet.GetChanges(DataRowState.Added));
            adapters.e.ExecuteNonQuery();
            RelinkChain(newRow.Key, previousRow, adapters);
        }

        /// <summary>
        /// Walks from startRow along ContactId until Column6 is null, setting each row's OwnerId to
        /// ownerId. Only the first row also gets BranchId set to ownerId and, when startRow has
        /// Column3, its Description. Example: new row N replaces P, whose ContactId is Q, and Q has
        /// Column6 null; P gets OwnerId N and BranchId N, Q gets OwnerId N, and the loop stops.
        /// </summary>
        private static void RelinkChain(Guid ownerId, CreditorRegistryDataSet.CreditorAccountRow startRow, Z adapters)
        {
            var currentKey = startRow.Key;
            bool isFirst = true;
            while (currentKey != new Guid())
            {
                var chainDataSet = new CreditorRegistryDataSet();
                // Clearing the parameters each time keeps the aHz parameter from being added again
                // on every pass.
                adapters.DataAdapter.SelectCommand.Parameters.Clear();
                DbAdapterHelper.AddValueParameter(adapters.DataAdapter.SelectCommand, StringTable.aHz(), RecordHelper.ToDbValue(currentKey));
                adapters.DataAdapter.Fill(chainDataSet);
                // Each key in the chain must load a row; a missing one throws here and the
                // caller's transaction is rolled back.
                var chainRow = chainDataSet.b[0];
                chainRow.OwnerId = ownerId;
                if (isFirst)
                {
                    chainRow.BranchId = ownerId;
                    if (!startRow.IsColumn3Null())
                    {
                        chainRow.Description = startRow.Description;
                    }
                    isFirst = false;
                }
                // Saves through the adapter's update command, which UpdateRecord has already
                // placed in the transaction.
                adapters.DataAdapter.Update(chainDataSet.GetChanges(DataRowState.Modified));
                if (chainRow.IsColumn6Null())
                {
                    currentKey = new Guid();
                }
                else
                {
                    currentKey = chainRow.ContactId;
                }
            }
        }

        /// <summary>
        /// Deletes one row in a single transaction, first repairing the links of its neighbours so
        /// the chain stays connected.
        /// </summary>
        public static void DeleteCascade(Guid id)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            try
            {
                adapters.Transaction = adapters.Connection.BeginTransaction();
                adapters.DeleteCommand.Transaction = adapters.Transaction;
                adapters.SelectCommand.Transaction = adapters.Transaction;
                adapters.lnk.Transaction = adapters.Transaction;
                var recordDataSet = new CreditorRegistryDataSet();
                var neighbourDataSet = new CreditorRegistryDataSet();
                FillById(id, recordDataSet, adapters.Transaction);
                var record = recordDataSet.b[0];
                // When the row is its own owner and Column6 is set, commands F and lnk run first
                // with OwnerId bound under the StringTable.aHX() name, and then the row is
                // deleted.
                if (record.Key == record.OwnerId)
                {
                    if (!record.IsColumn6Null())
                    {
                        adapters.F.Transaction = adapters.Transaction;
                        NewLateBinding.LateSetComplex(adapters.F.Parameters[StringTable.aHX()], null, StringTable.ua(), new object[] { RecordHelper.ToDbValue(record.OwnerId) }, null, null, false, true);
                        adapters.F.ExecuteNonQuery();
                        NewLateBinding.LateSetComplex(adapters.lnk.Parameters[StringTable.aHX()], null, StringTable.ua(), new object[] { RecordHelper.ToDbValue(record.OwnerId) }, null, null, false, true);
                        adapters.lnk.ExecuteNonQuery();
                    }
                    ExecuteDelete(adapters, id);
                }
                else
                {
                    // For a row inside a chain, the row its ContactId names takes over the row's
                    // BranchId, and the row its BranchId names takes over its ContactId, or gets
                    // Column6 cleared. Example: X to R to Y becomes X to Y.
                    adapters.UpdateCommand.Transaction = adapters.Transaction;
                    if (!record.IsColumn6Null())
                    {
                        neighbourDataSet = new CreditorRegistryDataSet();
                        FillById(record.ContactId, neighbourDataSet, adapters.Transaction);
                        neighbourDataSet.b[0].BranchId = record.BranchId;
                        adapters.DataAdapter.Update(neighbourDataSet.GetChanges(DataRowState.Modified));
                    }
                    neighbourDataSet = new CreditorRegistryDataSet();
                    FillById(record.BranchId, neighbourDataSet, adapters.Transaction);
                    if (record.IsColumn6Null())
                    {
                        neighbourDataSet.b[0].SetColumn6Null();
                    }
                    else
                    {
                        neighbourDataSet.b[0].ContactId = record.ContactId;
                    }
                    adapters.DataAdapter.Update(neighbourDataSet.GetChanges(DataRowState.Modified));
                    ExecuteDelete(adapters, id);
                }
                adapters.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var error = ex;
                adapters.Transaction.Rollback();
                throw new DataAccessException(StringTable.ahE(), error);
            }
        }

        /// <summary>
        /// Binds id under the StringTable.ahe() name on the delete command and runs it, using
        /// whatever transaction the caller set on that command.
        /// </summary>
        private static void ExecuteDelete(Z adapters, Guid id)
        {
            NewLateBinding.LateSetComplex(adapters.DeleteCommand.Parameters[StringTable.ahe()], null, StringTable.ua(), new object[] { RecordHelper.ToDbValue(id) }, null, null, false, true);
            adapters.DeleteCommand.ExecuteNonQuery();
        }

        /// <summary>
        /// Runs command f and then command lnl, each with id under the StringTable.aFO() name and
        /// both in the caller's transaction, with no wrapping of errors.
        /// </summary>
        public static void DeleteLinkRows(Guid id, IDbTransaction transaction)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            adapters.Transaction = transaction;
            adapters.f.Transaction = adapters.Transaction;
            NewLateBinding.LateSetComplex(adapters.f.Parameters[StringTable.aFO()], null, StringTable.ua(), new object[] { RecordHelper.ToDbValue(id) }, null, null, false, true);
            adapters.f.ExecuteNonQuery();
            adapters.lnl.Transaction = adapters.Transaction;
            NewLateBinding.LateSetComplex(adapters.lnl.Parameters[StringTable.aFO()], null, StringTable.ua(), new object[] { RecordHelper.ToDbValue(id) }, null, null, false, true);
            adapters.lnl.ExecuteNonQuery();
        }

        /// <summary>
        /// Reads the first column of each result row from the command adapters.A builds for id, as
        /// a Guid. No rows gives an empty list. The command and its reader are disposed when
        /// reading ends.
        /// </summary>
        public static List<Guid> GetIds(Guid id, IDbTransaction transaction = null)
        {
            var ids = new List<Guid>();
            var adapters = new Z(ref DbConnectionManager.Connection);
            try
            {
                var command = adapters.A(id);
                if (transaction != null)
                {
                    command.Transaction = transaction;
                }
                using (command)
                {
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ids.Add(reader.GetGuid(0));
                        }
                    }
                }

                return ids;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var error = ex;
                throw new DataAccessException(StringTable.ahF(), error);
            }
        }
        /// <summary>
        /// transaction must not be null, since its Connection builds the Z and GetIds runs inside
        /// it. Command G is prepared once and then run once per id, with only the aHz parameter
        /// value changing between runs.
        /// </summary>
        public static void ExecuteForEachId(Guid id, IDbTransaction transaction)
        {
            var ids = GetIds(id, transaction);
            var connection = transaction.Connection;
            var adapters = new Z(ref connection);
            var command = adapters.G;
            command.Transaction = transaction;
            command.Prepare();
            using (command)
            {
                foreach (var itemId in ids)
                {
                    ((IDataParameter)command.Parameters[StringTable.aHz()]).Value = itemId;
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Returns null when Column6 is null; otherwise it loads, without a transaction, the row
        /// named by ContactId.
        /// </summary>
        public static CreditorRegistryDataSet.CreditorAccountRow GetParent(CreditorRegistryDataSet.CreditorAccountRow row)
        {
            CreditorRegistryDataSet.CreditorAccountRow result;
            if (row.IsColumn6Null())
            {
                result = null;
            }
            else
            {
                var dataSet = new CreditorRegistryDataSet();
                FillById(row.ContactId, dataSet, null);
                result = dataSet.b[0];
            }
            return result;
        }

        /// <summary>
        /// Returns null when Column7 is null; otherwise it loads, without a transaction, the row
        /// named by BranchId.
        /// </summary>
        public static CreditorRegistryDataSet.CreditorAccountRow GetSibling(CreditorRegistryDataSet.CreditorAccountRow row)
        {
            CreditorRegistryDataSet.CreditorAccountRow result;
            if (row.IsColumn7Null())
            {
                result = null;
            }
            else
            {
                var dataSet = new CreditorRegistryDataSet();
                FillById(row.BranchId, dataSet, null);
                result = dataSet.b[0];
            }
            return result;
        }

        /// <summary>
        /// Returns the day part of either the row's own Date or its GetParent row's Date, chosen by
        /// useOwnDate. It falls back to DateTime.MinValue when that date is null or no parent
        /// exists.
        /// </summary>
        public static DateTime GetEffectiveFrom(CreditorRegistryDataSet.CreditorAccountRow row, bool useOwnDate)
        {
            DateTime result;
            if (useOwnDate)
            {
                if (row.IsColumn2Null())
                {
                    result = DateTime.MinValue;
                }
                else
                {
                    result = row.Date.Date;
                }
            }
            else
            {
                var parent = GetParent(row);
                if (parent == null || parent.IsColumn2Null())
                {
                    result = DateTime.MinValue;
                }
                else
                {
                    result = parent.Date.Date;
                }
            }
            return result;
        }

        /// <summary>
        /// Returns the GetSibling row's Date with its time kept, unlike GetEffectiveFrom, or
        /// DateTime.MaxValue when there is no sibling or its date is null.
        /// </summary>
        public static DateTime GetEffectiveTo(CreditorRegistryDataSet.CreditorAccountRow row)
        {
            var sibling = GetSibling(row);
            DateTime result;
            if (sibling == null || sibling.IsColumn2Null())
            {
                result = DateTime.MaxValue;
            }
            else
            {
                result = sibling.Date;
            }
            return result;
        }

        /// <summary>
        /// Saves table b in the caller's transaction, or in a new ReadCommitted one when none is
        /// given. Only a transaction it opened itself is committed or rolled back here.
        /// </summary>
        public static void SaveChanges(CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
        {
            var adapters = new Z(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    adapters.Transaction = adapters.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapters.Transaction = transaction;
                }
                adapters.DataAdapter.InsertCommand.Transaction = adapters.Transaction;
                adapters.DataAdapter.UpdateCommand.Transaction = adapters.Transaction;
                adapters.DataAdapter.DeleteCommand.Transaction = adapters.Transaction;
                // Changes are applied in three passes, added rows first, then modified, then
                // deleted, each pass skipped when GetChanges returns null.
                if (dataSet.b.GetChanges(DataRowState.Added) != null)
                {
                    DbAdapterHelper.UpdateTable(adapters.DataAdapter, dataSet.b.GetChanges(DataRowState.Added));
                }

                if (dataSet.b.GetChanges(DataRowState.Modified) != null)
                {
                    DbAdapterHelper.UpdateTable(adapters.DataAdapter, dataSet.b.GetChanges(DataRowState.Modified));
                }

                if (dataSet.b.GetChanges(DataRowState.Deleted) != null)
                {
                    DbAdapterHelper.UpdateTable(adapters.DataAdapter, dataSet.b.GetChanges(DataRowState.Deleted));
                }

                if (transaction == null)
                {
                    adapters.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                var error = ex;
                // A caller's transaction is left open so the caller decides whether to roll back.
                if (transaction == null)
                {
                    adapters.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.aaa(), error);
            }
        }
    }
}
