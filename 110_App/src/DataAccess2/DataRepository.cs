/*
 * Reads and writes rows for a version GUID through ADO.NET interfaces. Every SQL text is built by
 * joining StringTable fragments, and every value is bound as a named parameter. Queries return
 * RowBatch data sets, filled by an adapter from DBCommandsHelper.GetAdapter and mapped onto the
 * table named StringTable.aRy(); five loaders share the select part that AppendSelectColumns
 * builds. The two save methods push a RowBatch's rows through the adapter inside a ReadCommitted
 * transaction and roll it back on failure. CopyRecords clones one version's rows into another
 * under the caller's transaction and returns the map from old keys to new keys.
 */
using GARTARO.DBHelpers;
using App.Messages;
using App.Resources;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace DataAccess2
{


    #region Gateway

    /// <summary>
    /// Keeps one connection for its whole life and runs every command on it. No method here opens
    /// or closes it, so the caller owns its state and disposal. The save methods call
    /// BeginTransaction, which needs the connection already open.
    /// </summary>
    internal class DataRepository
    {
        private IDbConnection _dbConnection;

        /// <summary>
        /// Set only by the constructor through the private setter. CopyRecords and its helpers use
        /// the connection of the transaction they are given, not this one.
        /// </summary>
        internal IDbConnection Connection
        {
           get=> _dbConnection; 
           private set=> _dbConnection=value;
        }

        public DataRepository(IDbConnection dbConnection) 
        {
            this.Connection = dbConnection;
        }

        /// <summary>
        /// Returns the first column of the first row as an int. It returns 0 when the query yields
        /// no row or a database null in that column. The start of the SQL text depends on the
        /// provider, and the shared tail is filtered by versionID.
        /// </summary>
        public int GetCount(System.Guid versionID)
        {
            System.Text.StringBuilder sqlText = new System.Text.StringBuilder();
            // Postgresql gets the cOs() prefix and every other provider gets cOT(). Both are
            // followed by the same amN() tail, so only the start of the text differs between
            // providers.
            if (GARTARO.DBHelpers.DBCommandsHelper.IsPostgresql(this.Connection))
                sqlText.Append(StringTable.cOs());
            else
                sqlText.Append(StringTable.cOT());

            sqlText.Append(StringTable.amN());

            // Declared outside the try so that the catch block can still reach it and close it.
            IDataReader dataReader = null;
            try
            {
                using (IDbCommand dbCommand = this.Connection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();
                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);
                    using (dataReader = dbCommand.ExecuteReader())
                    {
                        int result = 0;
                        // Read() is checked first, so GetValue is never called on an empty result.
                        // The null check keeps GetInt32 away from a database null, so in both
                        // cases result stays 0.
                        if (dataReader.Read()
                            && 
                            (!DBCommandsHelper.IsDbNull(dataReader.GetValue(0)))
                            )
                            result = dataReader.GetInt32(0);
                        return result;
                    }
                }
            }
            catch (Exception ex)
            {
                if (dataReader != null && !dataReader.IsClosed) { dataReader.Close(); }
                // The original exception is kept as the inner exception, so the provider's error
                // is still available to the caller.
                throw new ApplicationException(StringTable.cOt(), ex);
            }
        }

        /// <summary>
        /// Fills a new RowBatch from a six-fragment query filtered by versionID. If no rows match,
        /// the batch comes back without rows; the method never returns null.
        /// </summary>
        public RowBatch LoadById(System.Guid versionID)
        {
            System.Text.StringBuilder sqlText = new System.Text.StringBuilder();
            // The last three fragments form the same tail that LoadByKey ends with, and wH() and
            // wh() also close AppendSelectColumns. A change to these fragments therefore reaches
            // several queries at once.
            sqlText.Append(StringTable.wc());
            sqlText.Append(StringTable.cOU());
            sqlText.Append(StringTable.cOu());
            sqlText.Append(StringTable.wH());
            sqlText.Append(StringTable.wh());
            sqlText.Append(StringTable.wI());
            try
            {
                using (IDbCommand dbCommand = this.Connection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();
                    // The version GUID is bound under the LocalText649() name, which every
                    // version-filtered command in this class also uses.
                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    RowBatch typeOfDocumentDataDataSet = new RowBatch();
                    // The adapter is built for this connection by DBCommandsHelper. Fill opens the
                    // connection for the call and closes it afterwards if it was closed before.
                    IDbDataAdapter dataAdapter = DBCommandsHelper.GetAdapter(this.Connection);
                    // Maps the query's source table onto the RowBatch table named
                    // StringTable.aRy(), so rows land in that table and not in a default-named
                    // one.
                    dataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aRy());
                    dataAdapter.SelectCommand = dbCommand;
                    dataAdapter.Fill(typeOfDocumentDataDataSet);
                    return typeOfDocumentDataDataSet;
                }
            }
            catch (Exception ex)
            {
                // Each query has its own message key so the wrapper shows which load failed.
                // LoadById and LoadByNumber share cOV().
                throw new ApplicationException(StringTable.cOV(), ex);
            }
        }

        /// <summary>
        /// Same flow as LoadById, but with the cOv() select prefix and the cOW() error message;
        /// only the SQL text differs.
        /// </summary>
        public RowBatch LoadByKey(System.Guid versionID)
        {
            System.Text.StringBuilder sqlText = new System.Text.StringBuilder();
            sqlText.Append(StringTable.cOv());
            sqlText.Append(StringTable.wH());
            sqlText.Append(StringTable.wh());
            sqlText.Append(StringTable.wI());
            try
            {
                using (IDbCommand dbCommand = this.Connection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();
                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    RowBatch typeOfDocumentDataDataSet = new RowBatch();
                    IDbDataAdapter dataAdapter = DBCommandsHelper.GetAdapter(this.Connection);
                    dataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aRy());
                    dataAdapter.SelectCommand = dbCommand;
                    dataAdapter.Fill(typeOfDocumentDataDataSet);
                    return typeOfDocumentDataDataSet;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cOW(), ex);
            }
        }

        /// <summary>
        /// Uses the shared select part from AppendSelectColumns plus its own closing fragment,
        /// filtered only by versionID.
        /// </summary>
        public RowBatch LoadFiltered(System.Guid versionID)
        {
            System.Text.StringBuilder sqlText = new System.Text.StringBuilder();
            this.AppendSelectColumns(sqlText);
            sqlText.Append(StringTable.wI());
            try
            {
                using (IDbCommand dbCommand = this.Connection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();
                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    RowBatch typeOfDocumentDataDataSet = new RowBatch();
                    IDbDataAdapter dataAdapter = DBCommandsHelper.GetAdapter(this.Connection);
                    dataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aRy());
                    dataAdapter.SelectCommand = dbCommand;
                    dataAdapter.Fill(typeOfDocumentDataDataSet);
                    return typeOfDocumentDataDataSet;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cOw(), ex);
            }
        }

        /// <summary>
        /// Looks up rows by an integer key instead of by version. The key is bound under the cOx()
        /// name, which SaveUpdated and DeleteByNumber also use for the integer key.
        /// </summary>
        public RowBatch LoadByNumber(int id)
        {
            System.Text.StringBuilder sqlText = new System.Text.StringBuilder();
            this.AppendSelectColumns(sqlText);
            sqlText.Append(StringTable.cOX());
            try
            {
                using (IDbCommand dbCommand = this.Connection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();
                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cOx(),
                        DbType.Int32,
                        id);

                    RowBatch typeOfDocumentDataDataSet = new RowBatch();
                    IDbDataAdapter dataAdapter = DBCommandsHelper.GetAdapter(this.Connection);
                    // Clearing first leaves this mapping as the only one on the adapter, whatever
                    // GetAdapter returned.
                    dataAdapter.TableMappings.Clear();
                    dataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aRy());
                    dataAdapter.SelectCommand = dbCommand;
                    dataAdapter.Fill(typeOfDocumentDataDataSet);
                    return typeOfDocumentDataDataSet;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cOV(), ex);
            }
        }

        /// <summary>
        /// Filters by two GUIDs. The wK() parameter name also appears in both save methods, where
        /// its value comes from the LocalText698() column of each row.
        /// </summary>
        public RowBatch LoadByTwoIds(System.Guid stateID, System.Guid versionID)
        {
            System.Text.StringBuilder sqlText = new System.Text.StringBuilder();
            this.AppendSelectColumns(sqlText);
            sqlText.Append(StringTable.cOY());
            try
            {
                using (IDbCommand dbCommand = this.Connection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();
                    // stateID is added before versionID. If the provider binds parameters by
                    // position, this order must match the placeholders in the cOY() tail.
                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.wK(),
                        DbType.Guid,
                        stateID);
                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    RowBatch typeOfDocumentDataDataSet = new RowBatch();
                    IDbDataAdapter dataAdapter = DBCommandsHelper.GetAdapter(this.Connection);
                    dataAdapter.TableMappings.Clear();
                    dataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aRy());
                    dataAdapter.SelectCommand = dbCommand;
                    dataAdapter.Fill(typeOfDocumentDataDataSet);
                    return typeOfDocumentDataDataSet;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cOy(), ex);
            }
        }

        /// <summary>
        /// Same shape as LoadByTwoIds, but the first value is a string bound as DbType.String under
        /// acy(), with the cOZ() tail.
        /// </summary>
        public RowBatch LoadByName(string name, System.Guid versionID)
        {
            System.Text.StringBuilder sqlText = new System.Text.StringBuilder();
            this.AppendSelectColumns(sqlText);
            sqlText.Append(StringTable.cOZ());
            try
            {
                using (IDbCommand dbCommand = this.Connection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();
                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.acy(),
                        DbType.String,
                        name);
                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    RowBatch typeOfDocumentDataDataSet = new RowBatch();
                    IDbDataAdapter dataAdapter = DBCommandsHelper.GetAdapter(this.Connection);
                    dataAdapter.TableMappings.Clear();
                    dataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aRy());
                    dataAdapter.SelectCommand = dbCommand;
                    dataAdapter.Fill(typeOfDocumentDataDataSet);
                    return typeOfDocumentDataDataSet;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cOz(), ex);
            }
        }

        /// <summary>
        /// Same shape as LoadByName, with label bound under aDM(), the coA() tail and the coa()
        /// error message.
        /// </summary>
        public RowBatch LoadByLabel(string label, System.Guid versionID)
        {
            System.Text.StringBuilder sqlText = new System.Text.StringBuilder();
            this.AppendSelectColumns(sqlText);
            sqlText.Append(StringTable.coA());
            try
            {
                using (IDbCommand dbCommand = this.Connection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();
                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.aDM(),
                        DbType.String,
                        label);
                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    RowBatch typeOfDocumentDataDataSet = new RowBatch();
                    IDbDataAdapter dataAdapter = DBCommandsHelper.GetAdapter(this.Connection);
                    dataAdapter.TableMappings.Clear();
                    dataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aRy());
                    dataAdapter.SelectCommand = dbCommand;
                    dataAdapter.Fill(typeOfDocumentDataDataSet);
                    return typeOfDocumentDataDataSet;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.coa(), ex);
            }
        }

        /// <summary>
        /// Writes the select part shared by LoadFiltered, LoadByNumber, LoadByTwoIds, LoadByName
        /// and LoadByLabel. Each caller appends only its own tail, so the text written here must
        /// stay valid in front of all five tails.
        /// </summary>
        private void AppendSelectColumns(System.Text.StringBuilder sqlText)
        {
            sqlText.Append(StringTable.wc());
            sqlText.Append(StringTable.wD());
            sqlText.Append(StringTable.wd());
            sqlText.Append(StringTable.wE());
            sqlText.Append(StringTable.we());
            sqlText.Append(StringTable.coB());
            sqlText.Append(StringTable.wG());
            sqlText.Append(StringTable.cob());
            sqlText.Append(StringTable.coC());
            sqlText.Append(StringTable.coc());
            sqlText.Append(StringTable.coD());
            sqlText.Append(StringTable.wH());
            sqlText.Append(StringTable.wh());
        }

        /// <summary>
        /// Writes the batch through the adapter with only an insert command set, inside a
        /// ReadCommitted transaction. The batch may hold only added or unchanged rows. A modified
        /// or deleted row needs an update or delete command that is not set, so Update would throw,
        /// and the whole batch would be rolled back.
        /// </summary>
        public void SaveInserted(RowBatch dataChange)
        {
            System.Text.StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.cod());
            sqlText.Append(StringTable.coE());
            sqlText.Append(StringTable.coe());
            sqlText.Append(StringTable.coF());
            // Kept outside the try so the catch can roll it back. It stays null if CreateCommand
            // fails, and then no rollback is attempted.
            IDbTransaction transaction = null;
            try
            {
                using (IDbCommand dbCommand = this.Connection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();

                    //открытие транзакции
                    transaction = this.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    // Enlisting the command ties each row's insert to this one transaction, so the
                    // rollback below undoes them all together.
                    dbCommand.Transaction = transaction;

                    // Parameters are declared without values. The last argument names the source
                    // column from which the adapter fills the parameter for each row during
                    // Update. This first one has size 14; the others pass 0.
                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.CFP(),
                        DbType.String,
                        14,
                        StringTable.aiJ());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.cof(),
                        DbType.String,
                        0,
                        StringTable.coG());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.cog(),
                        DbType.Date,
                        0,
                        StringTable.coH());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.coh(),
                        DbType.Date,
                        0,
                        StringTable.coI());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.coi(),
                        DbType.String,
                        0,
                        StringTable.coJ());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.coj(),
                        DbType.Date,
                        0,
                        StringTable.coK());

                    // The version GUID comes from each row's CachedString747() column, the same
                    // column that CopyRecords sets to the new version.
                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        0,
                        StringTable.CachedString747());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.wK(),
                        DbType.Guid,
                        0,
                        StringTable.LocalText698());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.cok(),
                        DbType.String,
                        0,
                        StringTable.coL());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.col(),
                        DbType.String,
                        0,
                        StringTable.coM());

                    IDbDataAdapter dataAdapter = DBCommandsHelper.GetAdapter(this.Connection);
                    dataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aRy());
                    dataAdapter.InsertCommand = dbCommand;

                    // Update runs the insert once for each added row. A failure on any row throws
                    // before Commit, and the catch rolls back the rows already inserted.
                    dataAdapter.Update(dataChange);
                    //Commit Transaction
                    transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw new ApplicationException(StringTable.com(), ex);
            }
        }

        /// <summary>
        /// Uses the same transaction handling and the same ten column-bound parameters as
        /// SaveInserted. It adds the integer key from column coS(), bound under the cOx() name that
        /// LoadByNumber and DeleteByNumber use.
        /// </summary>
        public void SaveUpdated(RowBatch dataChange)
        {
            System.Text.StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.coN());
            sqlText.Append(StringTable.con());
            sqlText.Append(StringTable.coO());
            sqlText.Append(StringTable.coo());
            sqlText.Append(StringTable.coP());
            sqlText.Append(StringTable.cop());
            sqlText.Append(StringTable.coQ());
            sqlText.Append(StringTable.aMV());
            sqlText.Append(StringTable.coq());
            sqlText.Append(StringTable.coR());
            sqlText.Append(StringTable.cor());
            IDbTransaction transaction = null;
            try
            {
                using (IDbCommand dbCommand = this.Connection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();

                    //открытие транзакции
                    transaction = this.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    dbCommand.Transaction = transaction;

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.CFP(),
                        DbType.String,
                        14,
                        StringTable.aiJ());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.cof(),
                        DbType.String,
                        0,
                        StringTable.coG());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.cog(),
                        DbType.Date,
                        0,
                        StringTable.coH());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.coh(),
                        DbType.Date,
                        0,
                        StringTable.coI());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.coi(),
                        DbType.String,
                        0,
                        StringTable.coJ());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.coj(),
                        DbType.Date,
                        0,
                        StringTable.coK());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        0,
                        StringTable.CachedString747());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.wK(),
                        DbType.Guid,
                        0,
                        StringTable.LocalText698());


                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.cok(),
                        DbType.String,
                        0,
                        StringTable.coL());

                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.col(),
                        DbType.String,
                        0,
                        StringTable.coM());

                    // Only this save binds the row's key. coS() is also the key column that
                    // CopyRecords renumbers.
                    DBCommandsHelper.AddParameterWithoutValue(dbCommand,
                        StringTable.cOx(),
                        DbType.Int32,
                        0,
                        StringTable.coS());

                    IDbDataAdapter dataAdapter = DBCommandsHelper.GetAdapter(this.Connection);
                    // The same command is set as both UpdateCommand and InsertCommand, so the
                    // adapter sends modified rows and added rows through this one text. Deleted
                    // rows have no command, and Update would throw on them.
                    dataAdapter.UpdateCommand = dbCommand;
                    dataAdapter.InsertCommand = dbCommand;
                    dataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aRy());

                    dataAdapter.Update(dataChange);
                    //Commit Transaction
                    transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw new ApplicationException(StringTable.cos(), ex);
            }
        }

        /// <summary>
        /// Runs a single statement by integer key, outside any transaction. The affected row count
        /// is discarded, so a key with no matching row finishes without error.
        /// </summary>
        public void DeleteByNumber(int id)
        {
            string sqlText =StringTable.coT();
            try
            {
                using (IDbCommand dbCommand = this.Connection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText;

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.cOx(),
                        DbType.Int32,
                        id);

                    dbCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cot(), ex);
            }
        }

        /// <summary>
        /// Builds its own select from the coU(), cou() and coV() fragments instead of
        /// AppendSelectColumns. It is filtered by versionID and fills the same mapped table.
        /// </summary>
        public RowBatch LoadDetails(System.Guid versionID)
        {
            System.Text.StringBuilder sqlText = new System.Text.StringBuilder();
            sqlText.Append(StringTable.coU());
            sqlText.Append(StringTable.cou());
            sqlText.Append(StringTable.coV());
            sqlText.Append(StringTable.wh());
            sqlText.Append(StringTable.cov());
            try
            {
                using (IDbCommand dbCommand = this.Connection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    RowBatch typeOfDocumentDataDataSet = new RowBatch();
                    IDbDataAdapter dataAdapter = DBCommandsHelper.GetAdapter(this.Connection);
                    dataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aRy());
                    dataAdapter.SelectCommand = dbCommand;
                    dataAdapter.Fill(typeOfDocumentDataDataSet);
                    return typeOfDocumentDataDataSet;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.coW(), ex);
            }
        }

        /// <summary>
        /// Filters by version and an integer. Here the integer is bound under coY(), not under the
        /// cOx() name that LoadByNumber uses.
        /// </summary>
        public RowBatch LoadByNumberAndId(int id, System.Guid versionID)
        {
            System.Text.StringBuilder sqlText = new System.Text.StringBuilder();
            sqlText.Append(StringTable.cow());
            sqlText.Append(StringTable.coX());
            sqlText.Append(StringTable.wh());
            sqlText.Append(StringTable.cox());
            try
            {
                using (IDbCommand dbCommand = this.Connection.CreateCommand())
                {
                    dbCommand.CommandText = sqlText.ToString();

                    // Version is added before the integer. Keep this order in step with the text
                    // if the provider binds parameters by position.
                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        versionID);

                    DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.coY(),
                        DbType.Int32,
                        id);

                    RowBatch typeOfDocumentDataDataSet = new RowBatch();
                    IDbDataAdapter dataAdapter = DBCommandsHelper.GetAdapter(this.Connection);
                    dataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aRy());
                    dataAdapter.SelectCommand = dbCommand;
                    dataAdapter.Fill(typeOfDocumentDataDataSet);
                    return typeOfDocumentDataDataSet;
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.coy(), ex);
            }
        }

        /// <summary>
        /// Copies every row of oldVersionID as a new row under newVersionID, with one
        /// insert-from-select per row in the caller's transaction. It returns old key → new key,
        /// and new keys continue from GetMaxID. For example, if GetMaxID returns 40 and the old
        /// keys are 7 and 9, the copies get 41 and 42 and the map is {7→41, 9→42}. The method
        /// neither commits nor rolls back; with no old rows it returns an empty map.
        /// </summary>
        public Dictionary<int, int> CopyRecords(Guid oldVersionID, Guid newVersionID, System.Data.IDbTransaction dbTransaction)
        {
            Dictionary<int, int> result = new Dictionary<int, int>();
            // Called outside the try, so a failure here is not wrapped in ApplicationException. A
            // null result becomes 0, so numbering then starts at 1.
            int newID = this.GetMaxID(dbTransaction);

            try
            {
                // All old keys are read into a list, and the reader is closed, before any insert
                // runs on the same connection.
                IEnumerable<int> oldIDs = GetIDsForOldVersion(oldVersionID, dbTransaction);

                // The column list is fetched once and reused for every row's insert.
                System.Data.DataColumn[] columns =
                    DBCommandsHelper.GetTableColumns(dbTransaction.Connection,
                                                     StringTable.aRy());

                foreach (int oldID in oldIDs)
                {
                    Dictionary<string, object> newCommandValues = new Dictionary<string, object>();
                    // Sets the copy's version column to the new GUID and its key column coS() to
                    // the next number. ++newID increments before use, so the first copy gets
                    // GetMaxID()+1.
                    newCommandValues.Add(StringTable.CachedString747(), newVersionID);
                    newCommandValues.Add(StringTable.coS(), ++newID);

                    Dictionary<string, object> whereConditions = new Dictionary<string, object>();
                    // The source row for each copy is chosen by its old key.
                    whereConditions.Add(StringTable.coS(), oldID);

                    System.Data.IDbCommand insertCommand =
                        GARTARO.DBHelpers.Controllers.CommandController.GetInsertFromSelectCommand(
                        dbTransaction.Connection,
                        StringTable.aRy(),
                        columns,
                        newCommandValues,
                        whereConditions);

                    // Enlisted before execution so that the copy runs inside the caller's
                    // transaction.
                    insertCommand.Transaction = dbTransaction;
                    using (insertCommand)
                    {
                        insertCommand.ExecuteNonQuery();
                    }

                    // Dictionary.Add throws if the same old key comes back twice. The catch wraps
                    // that exception like any other failure.
                    result.Add(oldID, newID);
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.coZ(), ex);
            }
        }
        
        /// <summary>
        /// Reads the first column of every returned row into a list. Convert.ToInt32 accepts any
        /// integral type the provider returns. A database null makes the conversion throw, and the
        /// caller then receives it as an ApplicationException.
        /// </summary>
        private IEnumerable<int> GetIDsForOldVersion(Guid oldVersionID, IDbTransaction dbTransaction)
        {
            string sqlText = StringTable.coz();

            // Uses the transaction's connection and enlists the command, so the read runs inside
            // the caller's transaction.
            System.Data.IDbCommand dbCommand = dbTransaction.Connection.CreateCommand();
            dbCommand.CommandText = sqlText;
            dbCommand.Transaction = dbTransaction;

            DBCommandsHelper.AddParameterWithValue(dbCommand,
                        StringTable.LocalText649(),
                        DbType.Guid,
                        oldVersionID);

            List<int> result = new List<int>();

            try
            {
                using (dbCommand)
                {
                    using (IDataReader dataReader = dbCommand.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            object value = dataReader.GetValue(0);
                            result.Add(Convert.ToInt32(value));
                        }
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cPA(), ex);
            }
        }

        /// <summary>
        /// Runs the cPa() scalar query in the caller's transaction and returns the result as an
        /// int. It returns 0 when the result is null (no row) or DBNull. Nothing here wraps
        /// exceptions.
        /// </summary>
        private int GetMaxID(IDbTransaction dbTransaction)
        {
            string sqlText = StringTable.cPa();

            System.Data.IDbCommand dbCommand = dbTransaction.Connection.CreateCommand();
            dbCommand.CommandText = sqlText;
            dbCommand.Transaction = dbTransaction;

            using (dbCommand)
            {
                object o = dbCommand.ExecuteScalar();

                if (o != null && o != DBNull.Value) { return Convert.ToInt32(o); }

                return 0;
            }

        }

    }
    #endregion

}
