/*
 * Reads and writes a group of related tables over one IDbConnection that is given to the
 * constructor. All SQL text is built from StringTable fragments, and parameters are added through
 * DBCommandsHelper. Single values and counts come from ExecuteScalar. Loads fill typed DataSets
 * through an adapter whose table mapping sends the source table into the typed table. Saves send
 * DataSet row changes through adapter Update calls. LoadSummary, SaveAll and SaveEverything each
 * begin one ReadCommitted transaction, pass it to private helpers that bind every command to it,
 * and commit only after every step succeeds, rolling back otherwise. CopyLinks runs inside a
 * transaction owned by the caller and copies header rows and their two kinds of link rows, mapping
 * old ids to newly numbered ones. Nothing here opens or closes the connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using GARTARO.DBHelpers.Controllers;
using App.Messages;
using App.Resources;

namespace DataAccess2
{
    /// <summary>
    /// Keeps a single connection for its whole life, so every command it creates, and any
    /// transaction begun through it, shares that connection.
    /// </summary>
    internal class RecordRepository
    {
        /// <summary>
        /// База данных
        /// </summary>
        private IDbConnection _dbConnection;

        /// <summary>
        /// База данных
        /// </summary>
        internal IDbConnection GetConnection
        {
            get { return _dbConnection; }
            // The setter is private and only the constructor assigns it, so the connection cannot
            // be replaced after construction.
            private set { _dbConnection = value; }
        }

        /// <summary>
        /// Создает экземпляр класса
        /// </summary>
        /// <param name="db">База данных</param>
        public RecordRepository(IDbConnection db)
        {
            // A null connection is accepted here and only fails at the first CreateCommand or
            // BeginTransaction call.
            GetConnection = db;
        }

        /// <summary>
        /// Returns the scalar from the name query for this guid as a string, or an empty string
        /// when DBCommandsHelper.IsDbNull reports the result as empty. Runs outside any
        /// transaction.
        /// </summary>
        public string GetNameById(Guid guid)
        {
            StringBuilder strSql = new StringBuilder();
            // Fragments are joined with Append and no separator, so each fragment must carry its
            // own spacing. This differs from the summary queries below, which use AppendLine.
            strSql.Append(StringTable.SelectNamePart1());
            strSql.Append(StringTable.GuidFilterPart());

            try
            {
                using (IDbCommand command = GetConnection.CreateCommand())
                {
                    command.CommandText = strSql.ToString();
                    // The guid is bound as a parameter named by StringTable.LocalText649() rather
                    // than pasted into the SQL text. The same parameter name is used by every
                    // guid-filtered query in this class.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, guid);
                    object tempPath = command.ExecuteScalar();

                    if (!DBCommandsHelper.IsDbNull(tempPath))
                    {
                        return tempPath.ToString();
                    }
                    else
                    {
                        return string.Empty;
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure, from command creation to reading the result, is rethrown as one
                // ApplicationException with the original exception as InnerException.
                throw new ApplicationException(StringTable.SelectNameError(), ex);
            }
        }

        /// <summary>
        /// Updates the name for one guid inside its own ReadCommitted transaction that wraps the
        /// single statement.
        /// </summary>
        public void UpdateName(Guid guid, string name)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append(StringTable.UpdateNamePart1());
            strSql.Append(StringTable.GuidFilterPart());

            IDbTransaction transaction = null;

            try
            {
                using (IDbCommand command = GetConnection.CreateCommand())
                {
                    command.CommandText = strSql.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.NameParameter(), DbType.String, name);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, guid);
                    // The transaction begins only after the command and its parameters are ready.
                    // A failure before this line leaves transaction null, and the catch then skips
                    // Rollback.
                    transaction = GetConnection.BeginTransaction(IsolationLevel.ReadCommitted);
                    command.Transaction = transaction;
                    command.ExecuteNonQuery();
                    transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                if (transaction != null)
                {
                    // If Rollback itself throws, that exception leaves the catch block in place of
                    // the wrapped UpdateNameError.
                    transaction.Rollback();
                }
                throw new ApplicationException(StringTable.UpdateNameError(), ex);
            }
        }

        /// <summary>
        /// Runs the count query and then the sum query in one ReadCommitted transaction. After
        /// commit it packs them into a Money2. For example, a count of 3 and a sum of 1500.50 give
        /// Quantity 3 and Amount 1500.50.
        /// </summary>
        public Money2 LoadSummary(Guid idKadArbitr)
        {
            int mainCardCounter = 0;
            decimal mainCardSizeFiles = 0;

            IDbTransaction transaction = null;

            try
            {
                // Both helpers receive this transaction and create their commands from its
                // connection, so they must run before Commit.
                transaction = GetConnection.BeginTransaction(IsolationLevel.ReadCommitted);
                mainCardCounter = GetMainCardFilesCounter(idKadArbitr, transaction);
                mainCardSizeFiles = GetMainCardSizeFilesSum(idKadArbitr, transaction);
                transaction.Commit();
            }
            catch (Exception ex)
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw new ApplicationException(StringTable.LoadSummaryError(), ex);
            }

            // The result is built only after a successful commit. On any error the method throws
            // and returns no partial summary.
            Money2 summary = new Money2();
            summary.Quantity = mainCardCounter;
            summary.Amount = mainCardSizeFiles;
            return summary;
        }

        /// <summary>
        /// Builds the count query from seven fragments. AppendLine puts each one on its own line,
        /// and the last is appended without a trailing break.
        /// </summary>
        private int GetMainCardFilesCounter(Guid idKadArbitr, IDbTransaction transaction)
        {
            System.Text.StringBuilder strSql = new System.Text.StringBuilder();
            strSql.AppendLine(StringTable.CountItemsPart1());
            strSql.AppendLine(StringTable.SummaryFromPart());
            strSql.AppendLine(StringTable.CountItemsPart3());
            strSql.AppendLine(StringTable.GuidJoinPart());
            strSql.AppendLine(StringTable.SummaryFilterPart());
            strSql.AppendLine(StringTable.CountItemsPart6());
            strSql.Append(StringTable.CountItemsPart7());

            // The command comes from the transaction's connection and is enlisted in it, so it
            // runs inside LoadSummary's transaction.
            IDbCommand command = transaction.Connection.CreateCommand();
            using (command)
            {
                command.CommandText = strSql.ToString();
                command.Transaction = transaction;
                DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, idKadArbitr);
                object result = command.ExecuteScalar();
                // Null and DBNull both map to 0, so an empty result gives a zero count instead of
                // an exception.
                if ((result != System.DBNull.Value) && (result != null))
                {
                    // Convert.ToInt32 accepts any numeric scalar type. A value above int.MaxValue
                    // throws OverflowException, which LoadSummary wraps as LoadSummaryError.
                    return Convert.ToInt32(result);
                }
                return 0;
            }
        }

        /// <summary>
        /// Builds the sum query from eight fragments. It shares SummaryFromPart, GuidJoinPart and
        /// SummaryFilterPart with the count query, so both aggregate over the same joined and
        /// filtered source.
        /// </summary>
        private decimal GetMainCardSizeFilesSum(Guid idKadArbitr, IDbTransaction transaction)
        {
            System.Text.StringBuilder strSql = new System.Text.StringBuilder();
            strSql.AppendLine(StringTable.SumSizePart1());
            strSql.AppendLine(StringTable.SummaryFromPart());
            strSql.AppendLine(StringTable.SumSizePart3());
            strSql.AppendLine(StringTable.SumSizePart4());
            strSql.AppendLine(StringTable.GuidJoinPart());
            strSql.AppendLine(StringTable.SummaryFilterPart());
            strSql.AppendLine(StringTable.SumSizePart7());
            strSql.Append(StringTable.SumSizePart8());

            IDbCommand command = transaction.Connection.CreateCommand();
            using (command)
            {
                command.CommandText = strSql.ToString();
                command.Transaction = transaction;
                DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, idKadArbitr);
                object result = command.ExecuteScalar();
                // Null and DBNull map to decimal.Zero, so a sum over no rows is reported as 0.
                if ((result != System.DBNull.Value) && (result != null))
                {
                    // Convert.ToDecimal throws OverflowException for a floating result outside the
                    // decimal range.
                    return Convert.ToDecimal(result);
                }
                return decimal.Zero;
            }
        }

        /// <summary>
        /// Fills a new EntityRecord with the rows selected for the given id, filtered by
        /// DetailsFilterPart and ordered by DetailsOrderPart. GetLinkMap reuses the same filter and
        /// order fragments.
        /// </summary>
        public EntityRecord LoadDetails(Guid idKadArbitr)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append(StringTable.LoadDetailsPart1());
            strSql.Append(StringTable.LoadDetailsPart2());
            strSql.Append(StringTable.DetailsFilterPart());
            strSql.Append(StringTable.DetailsOrderPart());
            try
            {
                using (IDbCommand command = GetConnection.CreateCommand())
                {
                    command.CommandText = strSql.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, idKadArbitr);
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(GetConnection);
                    // The mapping sends the adapter's default source table into the typed
                    // HeaderTableName table. Without it, Fill would add a new untyped table under
                    // the default name.
                    adapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.HeaderTableName());
                    adapter.SelectCommand = command;
                    EntityRecord dataset = new EntityRecord();
                    adapter.Fill(dataset);
                    return dataset;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.LoadError(), ex);
            }
        }

        /// <summary>
        /// Fills a new EntryDataSet from a five-fragment query. Its filter, EntriesFilterPart, is
        /// also used by GetMainFilesTreeWithParentFiles.
        /// </summary>
        public EntryDataSet LoadEntries(Guid idKadArbitr)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append(StringTable.LoadEntriesPart1());
            strSql.Append(StringTable.LoadEntriesPart2());
            strSql.Append(StringTable.LoadEntriesPart3());
            strSql.Append(StringTable.EntriesFilterPart());
            strSql.Append(StringTable.LoadEntriesPart5());
            try
            {
                using (IDbCommand command = GetConnection.CreateCommand())
                {
                    command.CommandText = strSql.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, idKadArbitr);
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(GetConnection);
                    // Maps the source table onto EntryTableName so the rows land in the typed
                    // Entries table.
                    adapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.EntryTableName());
                    adapter.SelectCommand = command;
                    EntryDataSet dataset = new EntryDataSet();
                    adapter.Fill(dataset);
                    return dataset;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.LoadError(), ex);
            }
        }

        /// <summary>
        /// Returns the scalar from CountAllQuery, or 0 when it is reported as empty. GetMaxID runs
        /// the same query text.
        /// </summary>
        public int CountAll()
        {
            string strSql = StringTable.CountAllQuery();
            try
            {
                using (IDbCommand command = GetConnection.CreateCommand())
                {
                    command.CommandText = strSql;
                    object result = command.ExecuteScalar();
                    if (!DBCommandsHelper.IsDbNull(result))
                    {
                        // This is an unboxing cast, so it works only when the provider returns a
                        // boxed Int32. A long or decimal scalar throws InvalidCastException, which
                        // is wrapped as CountAllError.
                        return (int)result;
                    }
                    else
                    {
                        return 0;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.CountAllError(), ex);
            }
        }

        /// <summary>
        /// Inserts the rows of all three datasets inside one ReadCommitted transaction: headers,
        /// then entries, then details. A failure in any step rolls back the earlier steps.
        /// </summary>
        public void SaveAll(EntityRecord dataset, EntryDataSet filesDownloadedDataset, DetailDataSet filesEFRSBDataset)
        {
            IDbTransaction transaction = null;

            try
            {
                transaction = GetConnection.BeginTransaction(IsolationLevel.ReadCommitted);
                InsertMainCardFilesDataset(dataset, transaction);
                InsertMainCardFilesDownloadedDataset(filesDownloadedDataset, transaction);
                InsertMainCardFilesEFRSBDataset(filesEFRSBDataset, transaction);
                transaction.Commit();
            }
            catch
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                // The bare throw keeps the original stack trace. The helpers have already wrapped
                // their own errors in ApplicationException.
                throw;
            }
        }

        /// <summary>
        /// Sends the header dataset to the database with an insert-only adapter bound to the
        /// caller's transaction.
        /// </summary>
        private void InsertMainCardFilesDataset(EntityRecord dataset, IDbTransaction transaction)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append(StringTable.InsertHeadersPart1());
            strSql.Append(StringTable.InsertHeadersPart2());
            strSql.Append(StringTable.InsertHeadersPart3());
            strSql.Append(StringTable.InsertHeadersPart4());
            try
            {
                using (IDbCommand command = GetConnection.CreateCommand())
                {
                    command.CommandText = strSql.ToString();
                    // Parameters are added without values but with source column names, so
                    // adapter.Update reads each row's value from that column. For providers that
                    // bind by position, this order must match the placeholders in the insert
                    // fragments.
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.FileIdParameter(), DbType.Int32, 0, StringTable.FileIdColumn());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.DateParameter(), DbType.Date, 0, StringTable.DateColumn());
                    // The size value is typed Currency and read from the column named by
                    // StringTable.LocalText699().
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.SizeParameter(), DbType.Currency, 0, StringTable.LocalText699());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.PathParameter(), DbType.String, 0, StringTable.PathColumn());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.ChangedParameter(), DbType.Date, 0, StringTable.ChangedColumn());
                    command.Transaction = transaction;
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(GetConnection);
                    adapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.HeaderTableName());
                    adapter.InsertCommand = command;
                    // Update runs InsertCommand for Added rows only. With no UpdateCommand or
                    // DeleteCommand set, a Modified or Deleted header row makes Update throw, and
                    // the error is wrapped as InsertHeadersError.
                    adapter.Update(dataset);
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.InsertHeadersError(), ex);
            }
        }

        /// <summary>
        /// Inserts entry link rows. It first turns edited rows into new rows, so only InsertCommand
        /// is ever needed.
        /// </summary>
        private void InsertMainCardFilesDownloadedDataset(EntryDataSet filesDownloadedDataset, IDbTransaction transaction)
        {
            try
            {
                using (IDbCommand command = BuildInsertFilesDownloadedCommand())
                {
                    command.Transaction = transaction;
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(GetConnection);
                    adapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.EntryTableName());
                    adapter.InsertCommand = command;

                    // Each Modified row gets AcceptChanges (now Unchanged) and then SetAdded (now
                    // Added), so it is written as a new row. For example, 2 Added and 1 Modified
                    // rows give 3 inserts, while Unchanged and Deleted rows are left out.
                    foreach (EntryDataSet.EntryRow row in filesDownloadedDataset.Entries)
                    {
                        if (row.RowState == DataRowState.Modified)
                        {
                            row.AcceptChanges();
                            row.SetAdded();
                        }
                    }

                    // GetChanges returns null when there are no Added rows, hence the check. It
                    // also returns a copy, so Update accepts changes only on the copy, and the
                    // rows in filesDownloadedDataset keep their Added state.
                    DataSet addedRows = filesDownloadedDataset.GetChanges(DataRowState.Added);
                    if (addedRows != null)
                    {
                        adapter.Update(addedRows);
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.SaveEntriesError(), ex);
            }
        }

        /// <summary>
        /// Writes one entry link row directly. It reuses the command from
        /// BuildInsertFilesDownloadedCommand and fills its FileId and Image parameters by name.
        /// RemoveFilesLinkImages calls it while copying links.
        /// </summary>
        private void InsertIntoKadArbitrFileLinksImages(int guidFileInfo, int guidImage, IDbTransaction transaction)
        {
            try
            {
                using (IDbCommand command = BuildInsertFilesDownloadedCommand())
                {
                    // The connection is set to the transaction's own connection so the command and
                    // the transaction always match.
                    command.Connection = transaction.Connection;
                    command.Transaction = transaction;
                    (command.Parameters[StringTable.FileIdParameter()] as IDbDataParameter).Value = guidFileInfo;
                    (command.Parameters[StringTable.ImageParameter()] as IDbDataParameter).Value = guidImage;
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.SaveEntriesError(), ex);
            }
        }

        /// <summary>
        /// Same pattern as the entry insert, applied to the detail link rows through
        /// BuildInsertCommand and DetailTableName.
        /// </summary>
        private void InsertMainCardFilesEFRSBDataset(DetailDataSet filesEFRSBDataset, IDbTransaction transaction)
        {
            try
            {
                using (IDbCommand command = BuildInsertCommand())
                {
                    command.Transaction = transaction;
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(GetConnection);
                    adapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.DetailTableName());
                    adapter.InsertCommand = command;

                    // Modified detail rows are reset to Added so the insert-only adapter writes
                    // them. A Modified row would otherwise need an UpdateCommand.
                    foreach (DetailDataSet.DetailRow row in filesEFRSBDataset.Details)
                    {
                        if (row.RowState == DataRowState.Modified)
                        {
                            row.AcceptChanges();
                            row.SetAdded();
                        }
                    }

                    // Updates a copy of the Added rows. The rows in filesEFRSBDataset keep their
                    // Added state afterwards.
                    DataSet addedRows = filesEFRSBDataset.GetChanges(DataRowState.Added);
                    if (addedRows != null)
                    {
                        adapter.Update(addedRows);
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.SaveDetailsError(), ex);
            }
        }

        /// <summary>
        /// Writes one detail link row, pairing a header id with a message id. RemoveFilesLinkMData
        /// calls it for each copied header.
        /// </summary>
        private void InsertIntoKadArbitrFileLinksEFRSB(int guidFileInfo, int guidEfrsbMessageMData, IDbTransaction transaction)
        {
            try
            {
                using (IDbCommand command = BuildInsertCommand())
                {
                    // Uses the transaction's connection so the single insert joins the copy
                    // transaction.
                    command.Connection = transaction.Connection;
                    command.Transaction = transaction;
                    (command.Parameters[StringTable.FileIdParameter()] as IDbDataParameter).Value = guidFileInfo;
                    (command.Parameters[StringTable.MessageParameter()] as IDbDataParameter).Value = guidEfrsbMessageMData;
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.SaveDetailsError(), ex);
            }
        }

        /// <summary>
        /// Saves all pending changes in one ReadCommitted transaction. Headers go through
        /// UpdateHeaders, then entry and detail links are synchronized by deleting and inserting
        /// rows. Any failure rolls back all three steps and rethrows the original exception.
        /// </summary>
        public void SaveEverything(EntityRecord dataset, EntryDataSet filesDownloadedDataset, DetailDataSet filesEFRSBDataset)
        {
            IDbTransaction transaction = null;

            try
            {
                transaction = GetConnection.BeginTransaction(IsolationLevel.ReadCommitted);
                UpdateHeaders(dataset, transaction);
                SynchronizedMainCardFilesDownloadedDataset(filesDownloadedDataset, transaction);
                SynchronizedMainCardFilesEFRSBDataset(filesEFRSBDataset, transaction);
                transaction.Commit();
            }
            catch
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw;
            }
        }

        /// <summary>
        /// Writes header rows within the caller's transaction. The one parameterized command built
        /// here serves as both InsertCommand and UpdateCommand, so Added and Modified rows both
        /// execute it.
        /// </summary>
        internal void UpdateHeaders(EntityRecord dataset, IDbTransaction transaction)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append(StringTable.UpdateHeadersPart1());
            strSql.Append(StringTable.UpdateHeadersPart2());
            strSql.Append(StringTable.UpdateHeadersPart3());
            strSql.Append(StringTable.UpdateHeadersPart4());
            strSql.Append(StringTable.UpdateHeadersPart5());
            // FileIdFilterPart comes last, and the FileId parameter is likewise added last below.
            // The parameter order follows the fragment order.
            strSql.Append(StringTable.FileIdFilterPart());
            try
            {
                using (IDbCommand command = GetConnection.CreateCommand())
                {
                    command.CommandText = strSql.ToString();
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.DateParameter(), DbType.Date, 0, StringTable.DateColumn());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.SizeParameter(), DbType.Currency, 0, StringTable.LocalText699());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.PathParameter(), DbType.String, 0, StringTable.PathColumn());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.ChangedParameter(), DbType.Date, 0, StringTable.ChangedColumn());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.FileIdParameter(), DbType.Int32, 0, StringTable.FileIdColumn());
                    command.Transaction = transaction;
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(GetConnection);
                    adapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.HeaderTableName());
                    adapter.InsertCommand = command;
                    adapter.UpdateCommand = command;
                    // No DeleteCommand is set, so a Deleted header row makes Update throw. The
                    // error is wrapped as UpdateHeadersError, and SaveEverything then rolls back.
                    adapter.Update(dataset);
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.UpdateHeadersError(), ex);
            }
        }

        private void SynchronizedMainCardFilesDownloadedDataset(EntryDataSet filesDownloadedDataset, IDbTransaction transaction)
        {
            try
            {
                // Only insert and delete commands are configured. Modified rows appear in neither
                // change set, so edits to existing entry links are never sent.
                IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(GetConnection);
                adapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.EntryTableName());

                adapter.InsertCommand = BuildInsertFilesDownloadedCommand();
                adapter.InsertCommand.Transaction = transaction;

                // The delete command uses the same FileId and Image parameters and source columns
                // as the insert command.
                adapter.DeleteCommand = BuildDeleteFilesDownloadedCommand();
                adapter.DeleteCommand.Transaction = transaction;

                // The added and deleted rows are split into two separate sets. Deletes run before
                // inserts, and this order must be kept if a link is removed and added again within
                // one save.
                DataSet addedRows = filesDownloadedDataset.GetChanges(DataRowState.Added);
                // Both change sets are copies. Updating them leaves the pending changes in
                // filesDownloadedDataset untouched, so saving the same dataset again would send
                // them again.
                DataSet deletedRows = filesDownloadedDataset.GetChanges(DataRowState.Deleted);

                if (deletedRows != null)
                {
                    adapter.Update(deletedRows);
                }
                if (addedRows != null)
                {
                    adapter.Update(addedRows);
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.SyncEntriesError(), ex);
            }
        }

        private void SynchronizedMainCardFilesEFRSBDataset(DetailDataSet filesEFRSBDataset, IDbTransaction transaction)
        {
            try
            {
                // The adapter and its two commands are built fresh for each call and bound to the
                // caller's transaction.
                IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(GetConnection);
                adapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.DetailTableName());

                adapter.InsertCommand = BuildInsertCommand();
                adapter.InsertCommand.Transaction = transaction;

                adapter.DeleteCommand = BuildDeleteCommand();
                adapter.DeleteCommand.Transaction = transaction;

                // Added and deleted rows are taken as separate sets. Deletes are applied before
                // inserts, all inside the caller's transaction.
                DataSet addedRows = filesEFRSBDataset.GetChanges(DataRowState.Added);
                // GetChanges returns null when no row has the requested state, which is why both
                // sets are checked before Update.
                DataSet deletedRows = filesEFRSBDataset.GetChanges(DataRowState.Deleted);

                if (deletedRows != null)
                {
                    adapter.Update(deletedRows);
                }
                if (addedRows != null)
                {
                    adapter.Update(addedRows);
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.SyncDetailsError(), ex);
            }
        }

        /// <summary>
        /// Returns a new command on the repository connection with FileId and Image parameters
        /// mapped to their source columns. The caller owns it and must set Transaction, then either
        /// let an adapter fill the values for each row or set them directly.
        /// </summary>
        private IDbCommand BuildInsertFilesDownloadedCommand()
        {
            var strSql = new StringBuilder();
            strSql.Append(StringTable.InsertImageLinkPart1());
            strSql.Append(StringTable.InsertImageLinkPart2());
            strSql.Append(StringTable.InsertImageLinkPart3());
            IDbCommand command = GetConnection.CreateCommand();
            command.CommandText = strSql.ToString();
            DBCommandsHelper.AddParameterWithoutValue(command, StringTable.FileIdParameter(), DbType.Int32, 0, StringTable.FileIdColumn());
            DBCommandsHelper.AddParameterWithoutValue(command, StringTable.ImageParameter(), DbType.Int32, 0, StringTable.ImageColumn());
            return command;
        }

        /// <summary>
        /// Builds the delete counterpart of the entry link insert, with the same two parameters and
        /// source columns, so one row's values drive either statement.
        /// </summary>
        private IDbCommand BuildDeleteFilesDownloadedCommand()
        {
            var strSql = new StringBuilder();
            strSql.Append(StringTable.DeleteImageLinkPart1());
            strSql.Append(StringTable.DeleteImageLinkPart2());
            IDbCommand command = GetConnection.CreateCommand();
            command.CommandText = strSql.ToString();
            DBCommandsHelper.AddParameterWithoutValue(command, StringTable.FileIdParameter(), DbType.Int32, 0, StringTable.FileIdColumn());
            DBCommandsHelper.AddParameterWithoutValue(command, StringTable.ImageParameter(), DbType.Int32, 0, StringTable.ImageColumn());
            return command;
        }

        /// <summary>
        /// Builds the detail link insert with FileId and Message parameters. It is used both by
        /// adapters and by the single-row insert in InsertIntoKadArbitrFileLinksEFRSB.
        /// </summary>
        private IDbCommand BuildInsertCommand()
        {
            var strSql = new StringBuilder();

            strSql.Append(StringTable.InsertMessageLinkPart1());
            strSql.Append(StringTable.InsertMessageLinkPart2());
            strSql.Append(StringTable.InsertMessageLinkPart3());

            IDbCommand command = GetConnection.CreateCommand();
            command.CommandText = strSql.ToString();
            DBCommandsHelper.AddParameterWithoutValue(command, StringTable.FileIdParameter(), DbType.Int32, 0, StringTable.FileIdColumn());
            DBCommandsHelper.AddParameterWithoutValue(command, StringTable.MessageParameter(), DbType.Int32, 0, StringTable.MessageColumn());
            return command;
        }

        /// <summary>
        /// Builds the delete counterpart of the detail link insert, with the same FileId and
        /// Message parameters.
        /// </summary>
        private IDbCommand BuildDeleteCommand()
        {
            var strSql = new StringBuilder();
            strSql.Append(StringTable.DeleteMessageLinkPart1());
            strSql.Append(StringTable.DeleteMessageLinkPart2());
            IDbCommand command = GetConnection.CreateCommand();
            command.CommandText = strSql.ToString();
            DBCommandsHelper.AddParameterWithoutValue(command, StringTable.FileIdParameter(), DbType.Int32, 0, StringTable.FileIdColumn());
            DBCommandsHelper.AddParameterWithoutValue(command, StringTable.MessageParameter(), DbType.Int32, 0, StringTable.MessageColumn());
            return command;
        }

        /// <summary>
        /// Loads entry rows by an integer FileId instead of a guid, filtered with FileIdFilterPart.
        /// </summary>
        public EntryDataSet LoadEntriesByKey(int idKadArbitrFileInfo)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append(StringTable.LoadEntriesByKeyPart1());
            strSql.Append(StringTable.FileIdFilterPart());
            try
            {
                using (IDbCommand command = GetConnection.CreateCommand())
                {
                    command.CommandText = strSql.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.FileIdParameter(), DbType.Int32, idKadArbitrFileInfo);
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(GetConnection);
                    adapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.EntryTableName());
                    adapter.SelectCommand = command;
                    var dataset = new EntryDataSet();
                    adapter.Fill(dataset);
                    return dataset;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.LoadEntriesByKeyError(), ex);
            }
        }

        /// <summary>
        /// Reads (FileId, Image) pairs for a guid into a map from each FileId to its Image ids, in
        /// reader order. For example, rows (5,10), (5,11), (7,12) give {5:[10,11], 7:[12]}, and a
        /// repeated pair appears twice in the list.
        /// </summary>
        private Dictionary<int, List<int>> GetMainFilesTreeWithParentFiles(Guid guidFileInfo, IDbTransaction transaction)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append(StringTable.ImageTreePart1());
            strSql.Append(StringTable.ImageTreePart2());
            strSql.Append(StringTable.EntriesFilterPart());
            Dictionary<int, List<int>> mainFilesTreeWithParentFiles = new Dictionary<int, List<int>>();
            try
            {
                // With a transaction, the command is created from its connection and enlisted in
                // it. With null, it runs on the repository connection outside any transaction.
                IDbCommand command = null;
                if (transaction != null)
                {
                    command = transaction.Connection.CreateCommand();
                }
                else
                {
                    command = GetConnection.CreateCommand();
                }
                using (command)
                {
                    command.CommandText = strSql.ToString();
                    if (transaction != null)
                    {
                        command.Transaction = transaction;
                    }
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, guidFileInfo);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Convert.ToInt32 throws on DBNull, so a null FileId or Image value
                            // aborts the read and surfaces as ImageTreeError.
                            int firstID = Convert.ToInt32(reader[StringTable.FileIdColumn()]);
                            int secondID = Convert.ToInt32(reader[StringTable.ImageColumn()]);
                            List<int> listItems = null;
                            // The first pair seen for a FileId creates its list, and later pairs
                            // append to it.
                            if (mainFilesTreeWithParentFiles.ContainsKey(firstID))
                            {
                                listItems = mainFilesTreeWithParentFiles[firstID];
                                listItems.Add(secondID);
                            }
                            else
                            {
                                listItems = new List<int>();
                                listItems.Add(secondID);
                                mainFilesTreeWithParentFiles.Add(firstID, listItems);
                            }
                        }
                    }
                }
                return mainFilesTreeWithParentFiles;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.ImageTreeError(), ex);
            }
        }

        /// <summary>
        /// Deletes by FileId in a single statement outside any transaction.
        /// </summary>
        public void DeleteEntry(int idKadArbitrFileInfo)
        {
            string strSql = StringTable.DeleteEntryQuery();
            try
            {
                using (IDbCommand command = GetConnection.CreateCommand())
                {
                    command.CommandText = strSql;
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.FileIdParameter(), DbType.Int32, idKadArbitrFileInfo);

                    // The affected-row count is ignored, so deleting an id that does not exist is
                    // not an error.
                    command.ExecuteNonQuery();

                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.DeleteEntryError(), ex);
            }
        }

        /// <summary>
        /// Loads the header rows matching one FileId into a new EntityRecord mapped to
        /// HeaderTableName.
        /// </summary>
        public EntityRecord LoadHeaderById(int idKadArbitrFileInfo)
        {
            string strSql = StringTable.LoadHeaderQuery();
            try
            {
                using (IDbCommand command = GetConnection.CreateCommand())
                {
                    command.CommandText = strSql;
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.FileIdParameter(), DbType.Int32, idKadArbitrFileInfo);
                    EntityRecord datasetParent = new EntityRecord();
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(GetConnection);
                    adapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.HeaderTableName());
                    adapter.SelectCommand = command;
                    adapter.Fill(datasetParent);
                    return datasetParent;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.LoadHeaderError(), ex);
            }
        }

        /// <summary>
        /// Loads the detail rows matching one FileId into a new DetailDataSet mapped to
        /// DetailTableName.
        /// </summary>
        public DetailDataSet LoadDetailById(int idKadArbitrFileInfo)
        {
            string strSql = StringTable.LoadDetailQuery();
            try
            {
                using (IDbCommand command = GetConnection.CreateCommand())
                {
                    command.CommandText = strSql;
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.FileIdParameter(), DbType.Int32, idKadArbitrFileInfo);
                    DetailDataSet dataset = new DetailDataSet();
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(GetConnection);
                    adapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.DetailTableName());
                    adapter.SelectCommand = command;
                    adapter.Fill(dataset);
                    return dataset;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.LoadDetailError(), ex);
            }
        }

        /// <summary>
        /// Counts rows for a guid using the same GuidJoinPart as the summary queries. Here
        /// AppendLine also ends the last fragment with a line break.
        /// </summary>
        public int CountLinks(Guid guid)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.AppendLine(StringTable.CountLinksPart1());
            strSql.AppendLine(StringTable.CountLinksPart2());
            strSql.AppendLine(StringTable.CountLinksPart3());
            strSql.AppendLine(StringTable.GuidJoinPart());
            strSql.AppendLine(StringTable.CountLinksPart5());
            strSql.AppendLine(StringTable.CountLinksPart6());
            try
            {
                using (IDbCommand command = GetConnection.CreateCommand())
                {
                    command.CommandText = strSql.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, guid);
                    object result = command.ExecuteScalar();
                    // An empty result is reported as 0. Otherwise Convert.ToInt32 accepts any
                    // numeric scalar type.
                    if (DBCommandsHelper.IsDbNull(result))
                    {
                        return 0;
                    }
                    return Convert.ToInt32(result);
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.CountLinksError(), ex);
            }
        }

        /// <summary>
        /// Builds a map from each FileId to the Message ids linked to it for the given guid, using
        /// the same filter and order as LoadDetails. The transaction is optional. Without one, the
        /// query runs outside any transaction.
        /// </summary>
        public Dictionary<int, List<int>> GetLinkMap(Guid guidFileInfo, IDbTransaction transaction = null)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.AppendLine(StringTable.LinkMapPart1());
            strSql.AppendLine(StringTable.DetailsFilterPart());
            strSql.AppendLine(StringTable.DetailsOrderPart());
            Dictionary<int, List<int>> mainFilesTreeWithParentFiles = new Dictionary<int, List<int>>();
            try
            {
                IDbCommand command = null;
                if (transaction != null)
                {
                    command = transaction.Connection.CreateCommand();
                }
                else
                {
                    command = GetConnection.CreateCommand();
                }
                using (command)
                {
                    command.CommandText = strSql.ToString();
                    if (transaction != null)
                    {
                        command.Transaction = transaction;
                    }
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, guidFileInfo);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int secondID = Convert.ToInt32(reader[StringTable.MessageColumn()]);
                            int firstID = Convert.ToInt32(reader[StringTable.FileIdColumn()]);
                            List<int> listItems = null;
                            // Creates the list the first time a FileId is seen. For example, rows
                            // (5,100), (5,101) give {5:[100,101]}.
                            if (!mainFilesTreeWithParentFiles.ContainsKey(firstID))
                            {
                                listItems = new List<int>();
                                mainFilesTreeWithParentFiles.Add(firstID, listItems);
                            }
                            else
                            {
                                listItems = mainFilesTreeWithParentFiles[firstID];
                            }
                            listItems.Add(secondID);
                        }
                    }
                }
                return mainFilesTreeWithParentFiles;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.LinkMapError(), ex);
            }
        }

        /// <summary>
        /// Copies link data from sourceGuid to targetGuid inside the caller's transaction, which
        /// must not be null because its Connection is used. The first half copies headers that have
        /// message links. The second half adds image links only for headers copied in the first
        /// half.
        /// </summary>
        public void CopyLinks(Guid sourceGuid, Guid targetGuid, IDbTransaction transaction)
        {
            try
            {
                DataRepository filesLinkMDataController = new DataRepository(transaction.Connection);
                // The keys of the returned map are looked up by the Message ids from the source
                // link map. Its values become the Message ids of the new links.
                Dictionary<int, int> filesLinkMData = filesLinkMDataController.CopyRecords(sourceGuid, targetGuid, transaction);
                Dictionary<int, List<int>> mainFilesTreeWithParentFiles = GetLinkMap(sourceGuid, transaction);
                // Returns each source header id mapped to its new header id. The image step below
                // depends on this map.
                Dictionary<int, int> mainFilesLinkMData = RemoveFilesLinkMData(filesLinkMData, mainFilesTreeWithParentFiles, transaction);

                SummaryRepository filesLinkImagesController = new SummaryRepository(transaction.Connection);
                // The keys of this map are looked up by the Image ids from the source image map.
                // Its values become the Image ids of the new links.
                Dictionary<int, int> fileLinksImages = filesLinkImagesController.CopyRows(sourceGuid, targetGuid, transaction);
                Dictionary<int, List<int>> mainFilesTreeWithParentFilesImages = GetMainFilesTreeWithParentFiles(sourceGuid, transaction);
                // A header that has image links but no message links is absent from
                // mainFilesLinkMData, so its image links are not copied.
                RemoveFilesLinkImages(fileLinksImages, mainFilesTreeWithParentFilesImages, mainFilesLinkMData, transaction);
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.CopyLinksError(), ex);
            }
        }

        /// <summary>
        /// For each header in the link map, copies the header row under the next free id and
        /// inserts one message link for each linked id found in filesLinkMData. For example, max 40
        /// and map {5:[100,101]} with filesLinkMData {100:900} give header copy 41, link (41,900),
        /// result {5:41}, and 101 is skipped.
        /// </summary>
        private Dictionary<int, int> RemoveFilesLinkMData(Dictionary<int, int> filesLinkMData, Dictionary<int, List<int>> mainFilesTreeWithParentFiles, IDbTransaction transaction)
        {
            Dictionary<int, int> mainFilesLinkMData = new Dictionary<int, int>();
            // The header table's columns are read once and reused for every copy.
            DataColumn[] columns = DBCommandsHelper.GetTableColumns(GetConnection, StringTable.HeaderTableName());

            int maxid = GetMaxID(transaction);

            foreach (int parentID in mainFilesTreeWithParentFiles.Keys)
            {
                var mergedColumns = new Dictionary<string, object>();
                // Pre-increment gives the first copy GetMaxID()+1, and each later header in
                // enumeration order gets the next number.
                mergedColumns.Add(StringTable.FileIdColumn(), ++maxid);

                var overColumns = new Dictionary<string, object>();
                overColumns.Add(StringTable.FileIdColumn(), parentID);
                // Builds an insert-from-select on the header table through CommandController, with
                // FileId set to the new id in mergedColumns and to parentID in overColumns.
                IDbCommand command = CommandController.GetInsertFromSelectCommand(GetConnection, StringTable.HeaderTableName(), columns, mergedColumns, overColumns);
                command.Transaction = transaction;
                command.ExecuteNonQuery();

                foreach (int filesLMDataParent in mainFilesTreeWithParentFiles[parentID])
                {
                    if (filesLinkMData.ContainsKey(filesLMDataParent))
                    {
                        int guidAttachment = filesLinkMData[filesLMDataParent];

                        // maxid is the id just given to this header's copy, so every link in this
                        // loop points at the new header.
                        InsertIntoKadArbitrFileLinksEFRSB(maxid, guidAttachment, transaction);
                    }
                }

                mainFilesLinkMData.Add(parentID, maxid);
            }
            return mainFilesLinkMData;
        }

        /// <summary>
        /// For each header in the image map that was copied, inserts a link from the new header id
        /// to the mapped Image id for every Image id present in filesLinkImages. For example,
        /// {5:[200,201]}, mainFilesLinkMData {5:41} and filesLinkImages {200:800} give one link
        /// (41,800).
        /// </summary>
        private void RemoveFilesLinkImages(Dictionary<int, int> filesLinkImages, Dictionary<int, List<int>> mainFilesTreeWithParentFilesImages, Dictionary<int, int> mainFilesLinkMData, IDbTransaction transaction)
        {
            foreach (int guidFileInfo in mainFilesTreeWithParentFilesImages.Keys)
            {
                if (mainFilesLinkMData.ContainsKey(guidFileInfo))
                {
                    int fileLinksMDataGuid = mainFilesLinkMData[guidFileInfo];
                    foreach (int guidFileInfoParent in mainFilesTreeWithParentFilesImages[guidFileInfo])
                    {
                        if (filesLinkImages.ContainsKey(guidFileInfoParent))
                        {
                            int fileLinksImagesGuid = filesLinkImages[guidFileInfoParent];
                            InsertIntoKadArbitrFileLinksImages(fileLinksMDataGuid, fileLinksImagesGuid, transaction);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Runs CountAllQuery, the same text CountAll uses, inside the transaction and returns its
        /// value. RemoveFilesLinkMData numbers new header ids from this value plus one.
        /// </summary>
        private int GetMaxID(IDbTransaction transaction)
        {
            string strSql = StringTable.CountAllQuery();
            IDbCommand command = GetConnection.CreateCommand();
            command.CommandText = strSql;
            command.Transaction = transaction;
            using (command)
            {
                object result = command.ExecuteScalar();
                if ((result != null) && (result != System.DBNull.Value))
                {
                    // Unlike the unboxing cast in CountAll, Convert.ToInt32 accepts any numeric
                    // scalar type. Null or DBNull gives 0, so the first new id is 1.
                    return Convert.ToInt32(result);
                }
                else
                {
                    return 0;
                }
            }
        }
    }
}
