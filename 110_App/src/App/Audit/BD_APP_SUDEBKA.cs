/*
 * Loads report and part data through ADO.NET adapters, then writes new item rows back in one
 * transaction. ItemsService ties the three repositories together over one shared connection and
 * one id. Its constructor reads the excluded group ids and the part items once, filters them into
 * a cached array, and later calls reuse that array. ProcessItems turns chosen rows into new item
 * rows numbered from per-part counts read from the database, then saves them together. Every
 * repository method wraps any failure in DataMappingException with a message from StringTable and
 * keeps the original as the inner exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Text;
using App.Calendar2;
using App.DocumentScanning;
using App.Resources;

namespace App.Audit
{
    /// <summary>
    /// Read-only queries that fill a typed ReportDataSet; its two methods differ only in the SQL
    /// text and the error message.
    /// </summary>
    internal class ReportQueryRepository
    {
        private readonly IDbConnection _connection;

        /// <summary>Инициализирует новый экземпляр класса <see cref="ReportQueryRepository" /></summary>
        public ReportQueryRepository(IDbConnection connection)
        {
            _connection = connection;
        }

        /// <summary>
        /// Builds the statement from three StringTable fragments, binds id as its only parameter,
        /// and fills a new ReportDataSet through an adapter made for the same connection.
        /// </summary>
        public ReportDataSet GetReportDataById(Guid id)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.ReportByIdSelect());
            stringBuilder.Append(StringTable.ReportByIdFrom());
            stringBuilder.Append(StringTable.ReportByIdWhere());
            try
            {
                using (IDbCommand dbCommand = _connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.LocalText649(), id);
                    IDbDataAdapter dbDataAdapter = DatabaseHelpers.CreateAdapter(_connection);
                    // Maps the adapter's default source table onto the typed table's name, so Fill
                    // loads rows into the ReportDataSet's own table instead of adding a new one.
                    dbDataAdapter.TableMappings.Add(StringTable.DefaultTableName(), StringTable.ReportTableName());
                    ReportDataSet dataSet = new ReportDataSet();
                    dbDataAdapter.SelectCommand = dbCommand;
                    dbDataAdapter.Fill(dataSet);
                    return dataSet;
                }
            }
            catch (Exception ex)
            {
                // Any failure, from creating the command to filling, surfaces only as
                // DataMappingException.
                throw new DataMappingException(StringTable.ReportByIdLoadError(), ex);
            }
        }

        /// <summary>
        /// Same pattern as GetReportDataById, but the query uses the shared from, join and where
        /// fragments plus an order-by clause.
        /// </summary>
        public ReportDataSet GetReportData(Guid id)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.ReportSelect());
            stringBuilder.Append(StringTable.CommonFromClause());
            stringBuilder.Append(StringTable.CommonJoinClause());
            stringBuilder.Append(StringTable.CommonWhereClause());
            stringBuilder.Append(StringTable.ReportOrderBy());
            try
            {
                using (IDbCommand dbCommand = _connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.LocalText649(), id);
                    IDbDataAdapter dbDataAdapter = DatabaseHelpers.CreateAdapter(_connection);
                    dbDataAdapter.TableMappings.Add(StringTable.DefaultTableName(), StringTable.ReportTableName());
                    ReportDataSet dataSet = new ReportDataSet();
                    dbDataAdapter.SelectCommand = dbCommand;
                    dbDataAdapter.Fill(dataSet);
                    return dataSet;
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.ReportLoadError(), ex);
            }
        }
    }
    /// <summary>
    /// Read-only queries over part items; both methods fill a PartItemDataSet, and GetPartIds
    /// reduces it to its GroupId column.
    /// </summary>
    internal class PartQueryRepository
    {
        private readonly IDbConnection _connection;

        /// <summary>
        /// Delegate built on first use and then reused by every instance, since it captures no
        /// state.
        /// </summary>
        private static Func<PartItemDataSet.PartItemRow, Guid> _selectPartId;

        /// <summary>Инициализирует новый экземпляр класса <see cref="PartQueryRepository" /></summary>
        public PartQueryRepository(IDbConnection connection)
        {
            _connection = connection;
        }

        /// <summary>
        /// Uses the same shared from, join and where fragments as GetReportData, but with the
        /// part-item select list and ordering.
        /// </summary>
        public PartItemDataSet GetPartsById(Guid id)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.PartItemsSelect());
            stringBuilder.Append(StringTable.CommonFromClause());
            stringBuilder.Append(StringTable.CommonJoinClause());
            stringBuilder.Append(StringTable.CommonWhereClause());
            stringBuilder.Append(StringTable.PartItemsOrderBy());
            try
            {
                using (IDbCommand dbCommand = _connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.LocalText649(), id);
                    IDbDataAdapter dbDataAdapter = DatabaseHelpers.CreateAdapter(_connection);
                    dbDataAdapter.TableMappings.Add(StringTable.DefaultTableName(), StringTable.PartItemsTableName());
                    PartItemDataSet dataSet = new PartItemDataSet();
                    dbDataAdapter.SelectCommand = dbCommand;
                    dbDataAdapter.Fill(dataSet);
                    return dataSet;
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.PartItemsLoadError(), ex);
            }
        }

        /// <summary>
        /// Returns the GroupId of each filled row, in the order the query returns them, so the
        /// array can hold duplicates; ItemsService uses it as its exclusion list.
        /// </summary>
        public Guid[] GetPartIds(Guid id)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.PartIdsSelect());
            stringBuilder.Append(StringTable.PartIdsFrom());
            stringBuilder.Append(StringTable.PartIdsJoin());
            stringBuilder.Append(StringTable.PartIdsJoinCondition());
            stringBuilder.Append(StringTable.PartIdsJoin());
            stringBuilder.Append(StringTable.PartIdsWhere());
            try
            {
                using (IDbCommand dbCommand = _connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.LocalText649(), id);
                    IDbDataAdapter dbDataAdapter = DatabaseHelpers.CreateAdapter(_connection);
                    dbDataAdapter.TableMappings.Add(StringTable.DefaultTableName(), StringTable.PartItemsTableName());
                    PartItemDataSet dataSet = new PartItemDataSet();
                    dbDataAdapter.SelectCommand = dbCommand;
                    dbDataAdapter.Fill(dataSet);
                    // ToArray forces the projection here, inside the try and the using block, so
                    // the command is still alive while the rows are read.
                    return System.Linq.Enumerable.ToArray(dataSet.Items.Select(_selectPartId ?? (_selectPartId = row => row.GroupId)));
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.PartIdsLoadError(), ex);
            }
        }
    }
    /// <summary>
    /// Writes new item rows and counts existing ones; the SQL differs by provider only in the two
    /// expressions below.
    /// </summary>
    internal class ItemWriteRepository
    {
        private readonly IDbConnection _connection;

        /// <summary>Инициализирует новый экземпляр класса <see cref="ItemWriteRepository" /></summary>
        public ItemWriteRepository(IDbConnection connection)
        {
            _connection = connection;
        }

        /// <summary>
        /// Picks the provider-specific SQL fragment: the Postgres variant when DatabaseHelpers
        /// reports a Postgres connection, the default one otherwise. ValueExpression follows the
        /// same rule.
        /// </summary>
        private string KeyExpression
        {
            get
            {
                if (!DatabaseHelpers.IsPostgres(_connection))
                {
                    return StringTable.KeyExpressionDefault();
                }
                return StringTable.KeyExpressionPostgres();
            }
        }

        private string ValueExpression
        {
            get
            {
                if (!DatabaseHelpers.IsPostgres(_connection))
                {
                    return StringTable.ValueExpressionDefault();
                }
                return StringTable.ValueExpressionPostgres();
            }
        }

        /// <summary>
        /// Inserts every row of items that is in the Added state through the adapter's
        /// InsertCommand, all in one ReadCommitted transaction that is committed only after Update
        /// returns.
        /// </summary>
        public void SaveItems(ItemDataSet items)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.ItemInsertColumns());
            // The key and value expressions are spliced into the VALUES part, so the finished
            // insert text depends on the connection's provider.
            stringBuilder.Append(StringTable.ItemInsertValuesStart() + KeyExpression + StringTable.LocalText487() + ValueExpression + StringTable.ItemInsertValuesMiddle());
            stringBuilder.Append(StringTable.ItemInsertValuesEnd());
            stringBuilder.Append(StringTable.ItemInsertFooter());
            // Declared outside the try so the catch can roll back; it stays null if the failure
            // happens before BeginTransaction.
            IDbTransaction dbTransaction = null;
            try
            {
                using (IDbCommand dbCommand = _connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    // BeginTransaction needs an open connection; the command is tied to the
                    // transaction before Update runs it.
                    dbTransaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    dbCommand.Transaction = dbTransaction;
                    // Fifteen parameters, each given a DbType and a column name from StringTable;
                    // the adapter runs the insert once per added row.
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter1(), DbType.Guid, 0, StringTable.ItemColumn1());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter2(), DbType.Guid, 0, StringTable.LocalText696());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter3(), DbType.Int64, 0, StringTable.ItemColumn3());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter4(), DbType.String, 0, StringTable.ItemColumn4());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter5(), DbType.Date, 0, StringTable.LocalText700());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter6(), DbType.Date, 0, StringTable.ItemColumn6());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter7(), DbType.String, 0, StringTable.ItemColumn7());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter8(), DbType.Currency, 0, StringTable.ItemColumn8());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter9(), DbType.Currency, 0, StringTable.ItemColumn9());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter10(), DbType.String, 0, StringTable.ItemColumn10());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter11(), DbType.Currency, 0, StringTable.ItemColumn11());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter12(), DbType.Guid, 0, StringTable.ItemColumn12());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter13(), DbType.Guid, 0, StringTable.ItemColumn13());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter14(), DbType.Guid, 0, StringTable.ItemColumn14());
                    DatabaseHelpers.AddSizedParameter(dbCommand, StringTable.ItemParameter15(), DbType.Guid, 0, StringTable.ItemColumn15());
                    IDbDataAdapter dbDataAdapter = DatabaseHelpers.CreateAdapter(_connection);
                    dbDataAdapter.TableMappings.Add(StringTable.DefaultTableName(), StringTable.ItemTableName());
                    dbDataAdapter.InsertCommand = dbCommand;
                    // Update only sends rows whose state is Added; with no such rows nothing is
                    // inserted and the empty transaction is still committed.
                    dbDataAdapter.Update(items);
                    dbTransaction.Commit();
                }
            }
            catch (Exception ex)
            {
                // A failed insert rolls back every row written so far, so a batch is saved whole
                // or not at all.
                if (dbTransaction != null)
                {
                    dbTransaction.Rollback();
                }
                throw new DataMappingException(StringTable.ItemSaveError(), ex);
            }
        }

        /// <summary>
        /// Returns how many item rows already exist for partId, using a single scalar query.
        /// </summary>
        public long CountItems(Guid partId)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.ItemCountSelect());
            stringBuilder.Append(StringTable.ItemCountFrom());
            stringBuilder.Append(StringTable.CommonJoinClause());
            stringBuilder.Append(StringTable.ItemCountWhere());
            stringBuilder.Append(StringTable.ItemCountTail());
            try
            {
                using (IDbCommand dbCommand = _connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.PartIdParameterName(), partId);
                    object obj = dbCommand.ExecuteScalar();
                    // A database null or missing result counts as zero; otherwise the value is
                    // converted to long, so an integer result of any width works.
                    if (DatabaseHelpers.IsNull(obj))
                    {
                        return 0L;
                    }
                    return Convert.ToInt64(obj);
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.ItemCountError(), ex);
            }
        }
    }
    /// <summary>
    /// Works on one id: it loads the included part items once at construction and serves counts,
    /// report parts, locking and item creation from them.
    /// </summary>
    public class ItemsService
    {
        private readonly PartQueryRepository _partRepository;

        private readonly ReportQueryRepository _reportRepository;

        private readonly ItemWriteRepository _itemRepository;

        /// <summary>
        /// GroupId values from GetPartIds; part items whose GroupId appears here are dropped from
        /// _items.
        /// </summary>
        private readonly Guid[] _excludedGroupIds;

        /// <summary>
        /// Part items kept by IsIncluded; it is filled once in the constructor and never reloaded,
        /// so later database changes are not seen.
        /// </summary>
        private readonly PartItemDataSet.PartItemRow[] _items;

        private readonly Guid _id;

        private readonly IDbConnection _connection;

        /// <summary>
        /// Lazily built delegates shared by all instances; each captures no instance state.
        /// </summary>
        private static Func<ReportDataSet.PartRow, global::W.BuildingRecord> _selectPartItem;

        private static Func<PartItemDataSet.PartItemRow, Guid> _selectPartKey;

        private static Func<PartItemDataSet.PartItemRow, long> _selectNetAmount;

        private static Func<PartItemDataSet.PartItemRow, long> _selectGrossAmount;

        private static Func<PartItemDataSet.PartItemRow, bool> _selectIsCredit;

        private static Func<PartItemDataSet.PartItemRow, Guid> _selectItemKey;

        private static Func<PartItemDataSet.PartItemRow, Guid> _selectDistinctPartId;

        /// <summary>Инициализирует новый экземпляр класса <see cref="ItemsService" />.</summary>
        public ItemsService(IDbConnection connection, Guid id)
        {
            _connection = connection;
            _id = id;
            _partRepository = new PartQueryRepository(connection);
            _reportRepository = new ReportQueryRepository(connection);
            _itemRepository = new ItemWriteRepository(connection);
            // The exclusion list has to be loaded before the filter on the next lines runs,
            // because IsIncluded reads _excludedGroupIds.
            _excludedGroupIds = _partRepository.GetPartIds(_id);
            PartItemDataSet val = _partRepository.GetPartsById(_id);
            // ToArray evaluates the filter now, so both constructor queries run here and a failing
            // query makes construction throw.
            _items = System.Linq.Enumerable.ToArray(System.Data.TypedTableBaseExtensions.Where(val.Items, new System.Func<PartItemDataSet.PartItemRow, bool>(IsIncluded)));
        }

        /// <summary>
        /// Queries the report again on every call and keeps only parts that have at least one
        /// included item; the mapping to BuildingRecord runs lazily as the result is enumerated.
        /// </summary>
        public IEnumerable<global::W.BuildingRecord> GetPartItems()
        {
            return System.Data.TypedTableBaseExtensions.Where(_reportRepository.GetReportDataById(_id).Parts, new System.Func<ReportDataSet.PartRow, bool>(HasItems)).Select(_selectPartItem ?? (_selectPartItem = part => CreditorMapper.ToRepaymentRequest(part)));
        }

        /// <summary>
        /// Counts the item rows ProcessPart would write for partId: each row without a GroupId
        /// counts once, and each distinct GroupId counts once. With two ungrouped rows and grouped
        /// rows G1, G1, G2 the result is 2 + 2 = 4.
        /// </summary>
        public int CountItemsForPart(Guid partId)
        {
            System.Collections.Generic.IEnumerable<System.Linq.IGrouping<System.Guid, PartItemDataSet.PartItemRow>> grouping = System.Linq.Enumerable.GroupBy(System.Linq.Enumerable.Where(_items, item => !item.IsGroupIdNull() && item.PartId == partId), _selectPartKey ?? (_selectPartKey = item => item.GroupId));
            return System.Linq.Enumerable.Count(_items, item => item.IsGroupIdNull() && item.PartId == partId) + System.Linq.Enumerable.Count(grouping);
        }

        /// <summary>
        /// Selects included items whose ItemId is in itemIds and processes them in SortOrder; ids
        /// with no included item are ignored.
        /// </summary>
        public void ProcessItems(System.Collections.Generic.IEnumerable<Guid> itemIds, global::W.ClaimHistoryRecord record)
        {
            // Contains walks itemIds once per cached item, so a lazy itemIds sequence is
            // enumerated again for each row.
            System.Collections.Generic.IEnumerable<PartItemDataSet.PartItemRow> values = System.Linq.Enumerable.OrderBy(System.Linq.Enumerable.Where(_items, item => System.Linq.Enumerable.Contains(itemIds, item.ItemId)), _selectNetAmount ?? (_selectNetAmount = item => item.SortOrder));
            ProcessItems(values, record);
        }

        /// <summary>
        /// Processes every included item of one part in SortOrder.
        /// </summary>
        public void ProcessPart(System.Guid partId, global::W.ClaimHistoryRecord record)
        {
            System.Collections.Generic.IEnumerable<PartItemDataSet.PartItemRow> values = System.Linq.Enumerable.OrderBy(System.Linq.Enumerable.Where(_items, item => item.PartId == partId), _selectGrossAmount ?? (_selectGrossAmount = item => item.SortOrder));
            ProcessItems(values, record);
        }

        /// <summary>
        /// Builds one new item row per ungrouped row and one per GroupId group, numbers them per
        /// part, and saves them in one call. rows is enumerated more than once, so a lazy sequence
        /// is evaluated again each time.
        /// </summary>
        public void ProcessItems(System.Collections.Generic.IEnumerable<PartItemDataSet.PartItemRow> rows, global::W.ClaimHistoryRecord record)
        {
            ItemDataSet aisclass = new ItemDataSet();

            // Seeds a counter for each distinct PartId with that part's existing item count from
            // the database, so new versions continue from there.
            System.Collections.Generic.Dictionary<System.Guid, long> inDict = LoadCounters(rows);

            // Splits rows into those without a GroupId (key true) and those with one; the groups
            // come out in the order their first row appears.
            foreach (System.Linq.IGrouping<bool, PartItemDataSet.PartItemRow> aggregationGroups in System.Linq.Enumerable.GroupBy(rows, _selectIsCredit ?? (_selectIsCredit = item => item.IsGroupIdNull())))
            {
                long num;
                System.Guid guid;
                long num2;

                // Each ungrouped row gets its own version. If a part already has 3 items, its next
                // two ungrouped rows get versions 4 and 5.
                if (aggregationGroups.Key)
                {
                    foreach (PartItemDataSet.PartItemRow row in aggregationGroups)
                    {
                        num = 1L;
                        if (inDict.ContainsKey(row.PartId))
                        {
                            System.Collections.Generic.Dictionary<System.Guid, long> dictionary = inDict;
                            guid = row.PartId;
                            num2 = dictionary[guid] + 1L;
                            dictionary[guid] = num2;
                            num = num2;
                        }
                        AddItemRow(aisclass, row, record, num);
                    }
                    
                    continue;
                }

                // Rows that share a GroupId produce a single item row, taken from the first row of
                // the group.
                foreach (System.Linq.IGrouping<System.Guid, PartItemDataSet.PartItemRow> grouping in System.Linq.Enumerable.GroupBy(aggregationGroups, _selectItemKey ?? (_selectItemKey = item => item.GroupId)))
                {
                    // Grouping keeps source order, so the first row is the one with the lowest
                    // SortOrder in that group when rows came through ProcessItems or ProcessPart.
                    PartItemDataSet.PartItemRow firstRow = System.Linq.Enumerable.First(grouping);
                    long num3 = 1L;
                    if (inDict.ContainsKey(firstRow.PartId))
                    {
                        System.Collections.Generic.Dictionary<System.Guid, long> dictionary = inDict;
                        guid = firstRow.PartId;
                        num2 = dictionary[guid] + 1L;
                        dictionary[guid] = num2;
                        num3 = num2;
                    }
                    AddItemRow(aisclass, firstRow, record, num3);
                }
            }
            // Everything collected is written in one transaction; if it fails, none of the new
            // rows are stored and the counters are not kept.
            _itemRepository.SaveItems(aisclass);
        }

        /// <summary>
        /// Passes DocumentCode.Unlock for this service's id to the shared ControlPersonCache
        /// instance, using the same connection. Lock does the same with DocumentCode.Lock.
        /// </summary>
        public void Unlock()
        {
            DocumentCode Operation = DocumentCode.Unlock;
            ControlPersonCache.GetInstance().ProcessById(_connection, _id, Operation, null);
        }

        public void Lock()
        {
            DocumentCode Operation = DocumentCode.Lock;
            ControlPersonCache.GetInstance().ProcessById(_connection, _id, Operation, null);
        }

        /// <summary>
        /// Creates one Added row in dataSet carrying the claim fields from record plus the item
        /// data from row.
        /// </summary>
        private void AddItemRow(ItemDataSet dataSet, PartItemDataSet.PartItemRow row, global::W.ClaimHistoryRecord record, long version)
        {
            ItemDataSet.ItemRow newRow = dataSet.Items.NewItemsRow();
            // Copies the record first, so the assignments below override any of the same fields it
            // sets.
            ClaimMapper.CopyToClaimRecord(record, newRow);
            newRow.Id = System.Guid.NewGuid();
            newRow.ItemId = row.ItemId;
            newRow.Version = version;
            newRow.Value = row.Value;
            newRow.Factor = 1m;
            // Each new row is its own root, with RootId equal to the Guid generated above.
            newRow.RootId = newRow.Id;
            dataSet.Items.AddItemsRow(newRow);
        }

        /// <summary>
        /// Runs one count query per distinct PartId in rows; an empty rows gives an empty
        /// dictionary and no queries.
        /// </summary>
        private System.Collections.Generic.Dictionary<System.Guid, long> LoadCounters(System.Collections.Generic.IEnumerable<PartItemDataSet.PartItemRow> rows)
        {
            System.Collections.Generic.Dictionary<System.Guid, long> counters = new System.Collections.Generic.Dictionary<System.Guid, long>();
            foreach (Guid key in rows.Select(_selectDistinctPartId ?? (_selectDistinctPartId = item => item.PartId)).Distinct())
            {
                counters.Add(key, _itemRepository.CountItems(key));
            }
            return counters;
        }

        /// <summary>
        /// Keeps rows without a GroupId, and rows whose GroupId is not in the exclusion list.
        /// </summary>
        private bool IsIncluded(PartItemDataSet.PartItemRow row)
        {
            return row.IsGroupIdNull() || !System.Linq.Enumerable.Contains(_excludedGroupIds, row.GroupId);
        }

        /// <summary>
        /// Checks the cached _items, not the database, for any item with the part's PartId.
        /// </summary>
        private bool HasItems(ReportDataSet.PartRow part)
        {
            return System.Linq.Enumerable.Any(_items, item => part.PartId == item.PartId);
        }
    }
}
