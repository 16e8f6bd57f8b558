/*
 * Loads, writes, counts, deletes and copies the rows of one database table through ADO.NET
 * interfaces, and reads a two-column quantity-and-amount summary for a given owner Guid. Every
 * public method except CopyRows runs on the connection passed to the constructor, and none of them
 * opens or closes that connection. Reads fill result objects through a provider-specific data
 * adapter, and InsertRows and UpdateRows push table changes inside their own ReadCommitted
 * transaction. CopyRows instead runs in a transaction the caller owns, using GetRowIds and
 * GetMaxRowId to number the copies. Every failure is rethrown as an ApplicationException with the
 * original exception kept as the inner exception.
 */
using System;
using System.Collections;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using System.Collections.Generic;
using System.Data.SqlClient;
using GARTARO.DBHelpers.Controllers;
using GARTARO.EFRSB.DB;
using App.Messages;
using App.Resources;

namespace DataAccess2
{
    /// <summary>
    /// Holds no state besides the connection, so one instance can serve many calls on that
    /// connection in sequence.
    /// </summary>
    class SummaryRepository
    {
        /// <summary>
        /// Shared by every method except CopyRows and its helpers, which use the connection of the
        /// transaction they are given.
        /// </summary>
        private IDbConnection connection;

        internal IDbConnection GetConnection()
        {
            return connection;
        }

        private void SetConnection(IDbConnection value)
        {
            connection = value;
        }

        /// <summary>
        /// The connection is stored as given; no null check is made here, so a null one only fails
        /// later when a command is created.
        /// </summary>
        public SummaryRepository(IDbConnection connection)
        {
            this.SetConnection(connection);
        }

        public Money2 LoadSummary(Guid ownerId)
        {
            StringBuilder query = new StringBuilder();

            // The provider decides the first part of the statement, and the tail appended after
            // this branch is the same for both providers.
            if (DBCommandsHelper.IsPostgresql(this.GetConnection()))
            {
                query.Append(StringTable.cQP());
            }
            else
            {
                query.Append(StringTable.cQp());
            }

            query.Append(StringTable.amN());
            IDataReader reader = null;

            try
            {
                using (IDbCommand command = this.GetConnection().CreateCommand())
                {
                    command.CommandText = query.ToString();
                    // The owner Guid is the only parameter; it filters the rows the summary is
                    // computed from.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, ownerId);
                    using (reader = command.ExecuteReader())
                    {
                        // Starts from zero quantity and zero amount, so an empty result or NULL
                        // columns still yield a usable value instead of null.
                        Money2 initial = new Money2();

                        initial.Quantity = 0;
                        initial.Amount = Decimal.Zero;

                        Money2 summary = initial;

                        // Only the first row is read. Column 0 is taken as Int32 quantity and
                        // column 1 as Decimal amount, and each NULL is skipped independently. For
                        // example, a row of (NULL, 150.00) gives Quantity 0 and Amount 150.00.
                        if (reader.Read())
                        {
                            if (!DBCommandsHelper.IsDbNull(reader.GetValue(0)))
                            {
                                summary.Quantity = reader.GetInt32(0);
                            }

                            if (!DBCommandsHelper.IsDbNull(reader.GetValue(1)))
                            {
                                summary.Amount = reader.GetDecimal(1);
                            }

                        }

                        return summary;
                    }

                }
            }
            catch (Exception ex)
            {
                // Closes the reader if the failure left it open, then wraps the error in an
                // ApplicationException.
                if (reader != null && !reader.IsClosed)
                {
                    reader.Close();
                }

                throw new ApplicationException(StringTable.cQQ(), ex);
            }
        }

        public B LoadAll()
        {
            string query = StringTable.cQq();

            try
            {
                using (IDbCommand command = this.GetConnection().CreateCommand())
                {
                    command.CommandText = query;
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(this.GetConnection());

                    adapter.SelectCommand = command;
                    // Maps the source table name of the query result to the target table name, so
                    // Fill puts the rows into that table of the result rather than into a new one.
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.cng());

                    B result = new B();
                    adapter.Fill(result);

                    return result;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cQR(), ex);
            }
        }

        public DependentTable LoadByGuid(Guid ownerId)
        {
            StringBuilder query = new StringBuilder();
            // This first fragment is shared with LoadById; the fragments after it pick the filter,
            // here by owner Guid.
            query.Append(StringTable.cQr());
            query.Append(StringTable.cQS());
            query.Append(StringTable.cQs());

            try
            {
                using (IDbCommand command = this.GetConnection().CreateCommand())
                {
                    command.CommandText = query.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, ownerId);
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(this.GetConnection());

                    adapter.SelectCommand = command;
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.cnF());

                    DependentTable result = new DependentTable();
                    adapter.Fill(result);

                    return result;
                }
            }
            catch (Exception ex)
            {
                // LoadByGuid and LoadById report failures with the same message.
                throw new ApplicationException(StringTable.cQT(), ex);
            }
        }

        public DependentTable LoadById(int id)
        {
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.cQr());
            // Reuses the opening fragment of LoadByGuid but filters by the integer id instead;
            // UpdateRows appends the same filter fragment.
            query.Append(StringTable.cQt());

            try
            {
                using (IDbCommand command = this.GetConnection().CreateCommand())
                {
                    command.CommandText = query.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.cpU(), DbType.Int32, id);
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(this.GetConnection());

                    adapter.SelectCommand = command;
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.cnF());

                    DependentTable result = new DependentTable();
                    adapter.Fill(result);

                    return result;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cQT(), ex);
            }
        }


        /// <summary>
        /// Sends the rows of the table that are marked as added to the database as inserts inside
        /// one transaction, so either all of them are stored or none are.
        /// </summary>
        public void InsertRows(DependentTable table)
        {
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.cQU());
            query.Append(StringTable.cQu());
            query.Append(StringTable.cQV());
            query.Append(StringTable.cQv());
            query.Append(StringTable.cQW());

            IDbTransaction transaction = null;

            try
            {
                using (IDbCommand command = this.GetConnection().CreateCommand())
                {
                    command.CommandText = query.ToString();
                    // Parameters get no value here; during Update the adapter fills them from each
                    // added row, one execution per row.
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.cQw(), DbType.Int32, 0, StringTable.cQX());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.VS(), DbType.Date, 0, StringTable.cQx());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.Vs(), DbType.Date, 0, StringTable.cQY());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.cQy(), DbType.Currency, 0, StringTable.cQZ());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.aCA(), DbType.String, 0, StringTable.vw());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.aGv(), DbType.Int32, 0, StringTable.azP());

                    // инициируем транзакцию
                    transaction = this.GetConnection().BeginTransaction(IsolationLevel.ReadCommitted);
                    // The command must be enlisted in the transaction, because the provider
                    // rejects commands that run on a connection with a pending transaction but are
                    // not enlisted in it.
                    command.Transaction = transaction;

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(this.GetConnection());
                    // Only an insert command is set, so only rows marked as added have a statement
                    // to run here.
                    adapter.InsertCommand = command;
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.cnF());
                    adapter.Update(table);

                    // подтверждаем транзакцию
                    transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                // отменяем транзакцию
                if (transaction != null)
                {
                    // Undoes any rows already inserted by Update before the error, then wraps the
                    // error.
                    transaction.Rollback();
                }

                throw new ApplicationException(StringTable.cQz(), ex);
            }
        }

        /// <summary>
        /// Writes changed rows of the table in one ReadCommitted transaction, with the same
        /// parameter set as InsertRows plus the row id used by the filter fragment.
        /// </summary>
        public void UpdateRows(DependentTable table)
        {
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.cqA());
            query.Append(StringTable.cqa());
            query.Append(StringTable.cqB());
            query.Append(StringTable.cqb());
            query.Append(StringTable.cQt());

            IDbTransaction transaction = null;

            try
            {
                using (IDbCommand command = this.GetConnection().CreateCommand())
                {
                    command.CommandText = query.ToString();
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.cQw(), DbType.Int32, 0, StringTable.cQX());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.VS(), DbType.Date, 0, StringTable.cQx());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.Vs(), DbType.Date, 0, StringTable.cQY());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.cQy(), DbType.Currency, 0, StringTable.cQZ());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.aCA(), DbType.String, 0, StringTable.vw());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.aGv(), DbType.Int32, 0, StringTable.azP());
                    // This extra id parameter binds the filter appended from the same fragment
                    // that LoadById uses.
                    DBCommandsHelper.AddParameterWithoutValue(command, StringTable.cpU(), DbType.Int32, 0, StringTable.cQB());

                    transaction = this.GetConnection().BeginTransaction(IsolationLevel.ReadCommitted);
                    command.Transaction = transaction;

                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(this.GetConnection());
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.cnF());
                    adapter.UpdateCommand = command;
                    // Both slots hold the same command, so added rows and modified rows both run
                    // this statement.
                    adapter.InsertCommand = command;
                    adapter.Update(table);

                    // Commit happens only after Update has handled every row; any failure before
                    // this reaches the rollback below.
                    transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }

                throw new ApplicationException(StringTable.cqC(), ex);
            }
        }

        /// <summary>
        /// Returns the scalar the query yields for the given code and owner Guid, or 0 when it
        /// yields DBNull.
        /// </summary>
        public int CountMatching(int code, Guid ownerId)
        {
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.cqc());
            query.Append(StringTable.cqD());

            try
            {
                using (IDbCommand command = this.GetConnection().CreateCommand())
                {
                    command.CommandText = query.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.cQw(), DbType.Int32, code);
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, ownerId);

                    object value = command.ExecuteScalar();

                    if (!DBCommandsHelper.IsDbNull(value))
                    {
                        // The direct cast unboxes, so it succeeds only when the provider returns a
                        // boxed Int32; any other numeric type throws here and is wrapped below.
                        return (int)value;
                    }

                    return 0;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cqd(), ex);
            }
        }

        /// <summary>
        /// The affected-row count from ExecuteNonQuery is not checked, so an id with no matching
        /// row passes without error.
        /// </summary>
        public void DeleteById(int id)
        {
            string query = StringTable.cqE();

            try
            {
                using (IDbCommand command = this.GetConnection().CreateCommand())
                {
                    command.CommandText = query.ToString();
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.cpU(), DbType.Int32, id);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cqe(), ex);
            }
        }

        public DependentTable LoadByCode(int code)
        {
            string query = StringTable.cqF();

            try
            {
                using (IDbCommand command = this.GetConnection().CreateCommand())
                {
                    command.CommandText = query;
                    // Binds the code under a different parameter name than CountMatching uses for
                    // its code.
                    DBCommandsHelper.AddParameterWithValue(command, StringTable.coY(), DbType.Int32, code);
                    IDbDataAdapter adapter = DBCommandsHelper.GetAdapter(this.GetConnection());

                    adapter.TableMappings.Add(StringTable.ui(), StringTable.cnF());
                    adapter.SelectCommand = command;

                    DependentTable result = new DependentTable();
                    adapter.Fill(result);

                    return result;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cqf(), ex);
            }
        }

        /// <summary>
        /// Duplicates every row owned by sourceId, giving each copy targetId as owner and a fresh
        /// id. It returns a map from old id to new id so the caller can relink rows that refer to
        /// the old ids. The caller owns the transaction and must commit or roll it back; this
        /// method does neither.
        /// </summary>
        public Dictionary<int, int> CopyRows(Guid sourceId, Guid targetId, IDbTransaction transaction)
        {
            Dictionary<int, int> idMap = new Dictionary<int, int>();

            try
            {
                IEnumerable<int> sourceRowIds = this.GetRowIds(sourceId, transaction);
                // The column list lets the insert-from-select copy every column, while the values
                // dictionary overrides the owner column and the id column.
                DataColumn[] columns = DBCommandsHelper.GetTableColumns(transaction.Connection, StringTable.cnF());
                // New ids are counted up from the current maximum. For example, with a maximum of
                // 40 and source ids 7 and 9, the copies get 41 and 42, and the map holds 7→41 and
                // 9→42.
                int lastId = this.GetMaxRowId(transaction);

                foreach (int oldId in sourceRowIds)
                {
                    Dictionary<string, object> values = new Dictionary<string, object>();
                    values.Add(StringTable.CachedString747(), targetId);
                    // Increments lastId and uses the new value in one step, so after the insert
                    // lastId is the id of the row just copied.
                    values.Add(StringTable.cQB(), lastId = lastId + 1);

                    Dictionary<string, object> filter = new Dictionary<string, object>();
                    // Selects the single source row to copy by its old id.
                    filter.Add(StringTable.cQB(), oldId);

                    IDbCommand insertCommand = CommandController.GetInsertFromSelectCommand(transaction.Connection, StringTable.cnF(), columns, values, filter);
                    // Enlisted in the caller's transaction so the copies commit or roll back
                    // together with the caller's other work.
                    insertCommand.Transaction = transaction;

                    using (insertCommand)
                    {
                        insertCommand.ExecuteNonQuery();
                    }

                    // A repeated old id would make Add throw, and that error is wrapped below like
                    // any other.
                    idMap.Add(oldId, lastId);
                }

                // With no source rows nothing is inserted and an empty map is returned.
                return idMap;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cqG(), ex);
            }
        }

        /// <summary>
        /// Reads the first column of every row the query returns for the owner, in the order the
        /// database returns them.
        /// </summary>
        private IEnumerable<int> GetRowIds(Guid ownerId, IDbTransaction transaction)
        {
            string query = StringTable.cqg();

            IDbCommand command = transaction.Connection.CreateCommand();
            command.CommandText = query;
            command.Transaction = transaction;

            DBCommandsHelper.AddParameterWithValue(command, StringTable.LocalText649(), DbType.Guid, ownerId);

            List<int> ids = new List<int>();

            try
            {
                using (command)
                {
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            object value = reader.GetValue(0);
                            // Convert.ToInt32 accepts whatever integer type the provider returns,
                            // but throws on DBNull.
                            ids.Add(Convert.ToInt32(value));
                        }
                    }
                }

                return ids;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cqH(), ex);
            }
        }

        /// <summary>
        /// Returns the value of a single-scalar query run inside the given transaction, or 0 when
        /// the query returns null or DBNull, so numbering in CopyRows then starts at 1.
        /// </summary>
        private int GetMaxRowId(IDbTransaction transaction)
        {
            string query = StringTable.cqh();

            IDbCommand command = transaction.Connection.CreateCommand();
            command.CommandText = query;
            command.Transaction = transaction;

            // This method has no catch of its own, so its errors reach CopyRows and are wrapped
            // there.
            using (command)
            {
                object value = command.ExecuteScalar();

                if (value != null && value != DBNull.Value)
                {
                    return Convert.ToInt32(value);
                }

                return 0;
            }
        }
    }
}
