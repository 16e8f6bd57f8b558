/*
 * Reads and writes rows of a typed document data set through an ADO.NET connection handed in at
 * construction. Every query text is assembled in a fixed order from string-table fragments; caller
 * values go into command parameters, and a data adapter from the helper library fills a new data
 * set or applies pending rows. Insert and Update declare their parameters without values, let the
 * adapter take values from each pending row, and run everything in one ReadCommitted transaction
 * that is committed only if all rows succeed. The search methods ask IsPostgresql to choose
 * dialect fragments and where a row cap goes. Failures are rethrown as ApplicationException with
 * the original as inner exception, except in CountByCode.
 */
using System;
using System.Linq;
using System.Text;


namespace DataAccess2
{
    /// <summary>
    /// One instance keeps one connection for all calls. The establishment id field is parsed with
    /// the Guid string constructor during construction, so a string-table value that is not a valid
    /// Guid string makes construction throw. SearchByName and SearchByNameLimited filter by that
    /// fixed id instead of a caller value.
    /// </summary>
    internal class RecordStore
    {
        /// <summary>
        /// соединение
        /// </summary>
        private System.Data.IDbConnection Connection
        { get; set; }

        /// <summary>
        /// the guid of current establishment
        /// </summary>
        private readonly System.Guid establishmentId = new System.Guid(App.Resources.StringTable.LocalText654());

        /// <summary>
        /// The connection is stored as given, with no null check and no Open call. Insert and
        /// Update call BeginTransaction and CountByCode calls ExecuteScalar directly, so the caller
        /// must open the connection before using those methods.
        /// </summary>
        public RecordStore(System.Data.IDbConnection oConnection)
        {
            this.Connection = oConnection;
        }

        // реестр документов
        public void Insert(App.Messages.DocumentDataSet oDataSet)
        {
            // The insert text is joined from ten string-table fragments in this order, so the
            // fragments only form a valid statement when they stay in sequence. The parameter
            // names declared below must match the placeholders in that text.
            System.Text.StringBuilder objQueryText = new System.Text.StringBuilder();
            objQueryText.Append(App.Resources.StringTable.InsertQueryPart01())
            .Append(App.Resources.StringTable.InsertQueryPart02())
            .Append(App.Resources.StringTable.InsertQueryPart03())
            .Append(App.Resources.StringTable.InsertQueryPart04())
            .Append(App.Resources.StringTable.InsertQueryPart05())
            .Append(App.Resources.StringTable.InsertQueryPart06())
            .Append(App.Resources.StringTable.InsertQueryPart07())
            .Append(App.Resources.StringTable.InsertQueryPart08())
            .Append(App.Resources.StringTable.InsertQueryPart09())
            .Append(App.Resources.StringTable.InsertQueryPart10());
            // The transaction is declared outside the try so the catch block can see it. It stays
            // null if the failure happens before BeginTransaction, for example in CreateCommand,
            // and in that case there is nothing to roll back.
            System.Data.IDbTransaction objTransaction = null;
            try
            {
                // The using block disposes the command after the commit, or when an exception
                // leaves the block, before the catch runs.
                using (System.Data.IDbCommand objDocsDependences = this.Connection.CreateCommand())
                {
                    objDocsDependences.CommandText = objQueryText.ToString();

                    // Here the transaction begins before the parameters are declared, while Update
                    // begins it after them. Either order works as long as the command is enlisted
                    // before the adapter runs it.
                    objTransaction = this.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                    // Enlisting is needed because the transaction belongs to the connection.
                    // Providers such as SqlClient refuse to run a command on a connection with a
                    // pending transaction unless the command carries that transaction.
                    objDocsDependences.Transaction = objTransaction;

                    // Each parameter gets a name, a DbType, a size and a last argument from the
                    // string table, and no value. Their values must therefore come from the data
                    // set rows when the adapter runs the command. Sizes are 0 for the Guid,
                    // Boolean and Int32 parameters, and 6 to 255 for the strings. The object id
                    // comes first here; in Update it is declared last.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.ObjectIdParameter(), System.Data.DbType.Guid, 0, App.Resources.StringTable.LocalText698());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.NameParameter(), System.Data.DbType.String, 255, App.Resources.StringTable.LocalText704());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter03(), System.Data.DbType.String, 50, App.Resources.StringTable.LocalText705());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter04(), System.Data.DbType.String, 50, App.Resources.StringTable.LocalText706());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.CodeParameter(), System.Data.DbType.String, 20, App.Resources.StringTable.LocalText702());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter06(), System.Data.DbType.String, 6, App.Resources.StringTable.SourceColumn06());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter07(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn07());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter08(), System.Data.DbType.String, 100, App.Resources.StringTable.SourceColumn08());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter09(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn09());
                    // The branch id is supplied per row here, unlike the name and number searches,
                    // which always use the establishment id field.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.BranchIdParameter(), System.Data.DbType.Guid, 0, App.Resources.StringTable.LocalText707());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter11(), System.Data.DbType.String, 25, App.Resources.StringTable.SourceColumn11());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter12(), System.Data.DbType.String, 25, App.Resources.StringTable.SourceColumn12());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter13(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn13());
                    // This is the one Boolean column of the row layout; the two Int32 parameters
                    // close the list.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter14(), System.Data.DbType.Boolean, 0, App.Resources.StringTable.SourceColumn14());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter15(), System.Data.DbType.Guid, 0, App.Resources.StringTable.SourceColumn15());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.SenderParameter(), System.Data.DbType.String, 50, App.Resources.StringTable.LocalText703());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter17(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn17());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter18(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn18());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter19(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn19());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter20(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn20());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter21(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn21());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter22(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn22());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter23(), System.Data.DbType.Int32, 0, App.Resources.StringTable.SourceColumn23());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter24(), System.Data.DbType.Int32, 0, App.Resources.StringTable.SourceColumn24());

                    // The adapter comes from the helper for this connection, so its concrete
                    // provider type follows the connection's.
                    System.Data.IDbDataAdapter objDocsDependencesDataAdapter = GARTARO.DBHelpers.DBCommandsHelper.GetAdapter(this.Connection);
                    // The table mapping links the adapter's source table name to the data set
                    // table that holds the rows. The same pair of names is used by every method
                    // here, so Fill and Update work on the same table.
                    objDocsDependencesDataAdapter.TableMappings.Add(App.Resources.StringTable.SourceTableName(), App.Resources.StringTable.DataSetTableName());
                    // Only InsertCommand is set. Rows in Added state are sent through it. For an
                    // adapter built on DbDataAdapter, modified or deleted rows find no command and
                    // make Update throw, which rolls back the whole call.
                    objDocsDependencesDataAdapter.InsertCommand = objDocsDependences;
                    // The adapter sends pending rows one at a time in the open transaction. The
                    // returned row count is not used.
                    objDocsDependencesDataAdapter.Update(oDataSet);
                    // The commit comes only after every row went through, so a failure on, say,
                    // the third of five rows also undoes the first two.
                    objTransaction.Commit();
                }
            }
            catch (System.Exception error)
            {
                // The null check skips rollback when the failure came before BeginTransaction.
                if (objTransaction != null)
                { objTransaction.Rollback(); }
                // Callers always see ApplicationException with the string-table message. The
                // provider error and its stack stay available through InnerException.
                throw new System.ApplicationException(App.Resources.StringTable.InsertFailedMessage(), error);
            }
        }

        // реестр документов
        public void Update(App.Messages.DocumentDataSet oDataSet)
        {
            // The update text is built from 23 fragments in this order, and the object-id filter
            // always comes last. That is why the object id parameter is declared after all the
            // others, at the end of the list.
            System.Text.StringBuilder objQueryText = new System.Text.StringBuilder();
            objQueryText.Append(App.Resources.StringTable.UpdateQueryPart01())
            .Append(App.Resources.StringTable.UpdateQueryPart02())
            .Append(App.Resources.StringTable.UpdateQueryPart03())
            .Append(App.Resources.StringTable.UpdateQueryPart04())
            .Append(App.Resources.StringTable.UpdateQueryPart05())
            .Append(App.Resources.StringTable.UpdateQueryPart06())
            .Append(App.Resources.StringTable.UpdateQueryPart07())
            .Append(App.Resources.StringTable.UpdateQueryPart08())
            .Append(App.Resources.StringTable.UpdateQueryPart09())
            .Append(App.Resources.StringTable.UpdateQueryPart10())
            .Append(App.Resources.StringTable.UpdateQueryPart11())
            .Append(App.Resources.StringTable.UpdateQueryPart12())
            .Append(App.Resources.StringTable.UpdateQueryPart13())
            .Append(App.Resources.StringTable.UpdateQueryPart14())
            .Append(App.Resources.StringTable.UpdateQueryPart15())
            .Append(App.Resources.StringTable.UpdateQueryPart16())
            .Append(App.Resources.StringTable.UpdateQueryPart17())
            .Append(App.Resources.StringTable.UpdateQueryPart18())
            .Append(App.Resources.StringTable.UpdateQueryPart19())
            .Append(App.Resources.StringTable.UpdateQueryPart20())
            .Append(App.Resources.StringTable.UpdateQueryPart21())
            .Append(App.Resources.StringTable.UpdateQueryPart22())
            .Append(App.Resources.StringTable.UpdateQueryPart23())
            .Append(App.Resources.StringTable.ObjectIdFilter());
            // As in Insert, the transaction is declared outside the try so that a failure before
            // BeginTransaction leaves it null and skips the rollback.
            System.Data.IDbTransaction objTransaction = null;
            try
            {
                using (System.Data.IDbCommand objDocsDependences = this.Connection.CreateCommand())
                {
                    objDocsDependences.CommandText = objQueryText.ToString();

                    // This is the same set of 23 parameters as Insert, with the same names, types,
                    // sizes and last arguments, minus the object id, which moves to the end. A
                    // column added to one method usually has to be added to the other as well.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.NameParameter(), System.Data.DbType.String, 255, App.Resources.StringTable.LocalText704());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter03(), System.Data.DbType.String, 50, App.Resources.StringTable.LocalText705());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter04(), System.Data.DbType.String, 50, App.Resources.StringTable.LocalText706());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.CodeParameter(), System.Data.DbType.String, 20, App.Resources.StringTable.LocalText702());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter06(), System.Data.DbType.String, 6, App.Resources.StringTable.SourceColumn06());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter07(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn07());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter08(), System.Data.DbType.String, 100, App.Resources.StringTable.SourceColumn08());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter09(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn09());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.BranchIdParameter(), System.Data.DbType.Guid, 0, App.Resources.StringTable.LocalText707());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter11(), System.Data.DbType.String, 25, App.Resources.StringTable.SourceColumn11());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter12(), System.Data.DbType.String, 25, App.Resources.StringTable.SourceColumn12());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter13(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn13());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter14(), System.Data.DbType.Boolean, 0, App.Resources.StringTable.SourceColumn14());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter15(), System.Data.DbType.Guid, 0, App.Resources.StringTable.SourceColumn15());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.SenderParameter(), System.Data.DbType.String, 50, App.Resources.StringTable.LocalText703());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter17(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn17());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter18(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn18());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter19(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn19());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter20(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn20());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter21(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn21());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter22(), System.Data.DbType.String, 255, App.Resources.StringTable.SourceColumn22());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter23(), System.Data.DbType.Int32, 0, App.Resources.StringTable.SourceColumn23());
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.Parameter24(), System.Data.DbType.Int32, 0, App.Resources.StringTable.SourceColumn24());
                    // The object id is declared last, in the same position as the filter appended
                    // at the end of the query text.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithoutValue(objDocsDependences, App.Resources.StringTable.ObjectIdParameter(), System.Data.DbType.Guid, 0, App.Resources.StringTable.LocalText698());

                    // The transaction starts only after all parameters exist. A failure while
                    // declaring them leaves it null, so the catch skips the rollback.
                    objTransaction = this.Connection.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                    objDocsDependences.Transaction = objTransaction;

                    System.Data.IDbDataAdapter objDocsDependencesDataAdapter = GARTARO.DBHelpers.DBCommandsHelper.GetAdapter(this.Connection);
                    objDocsDependencesDataAdapter.TableMappings.Add(App.Resources.StringTable.SourceTableName(), App.Resources.StringTable.DataSetTableName());
                    // One command serves both properties. Rows in Modified state and rows in Added
                    // state are therefore both sent through this same update text.
                    objDocsDependencesDataAdapter.UpdateCommand = objDocsDependences;
                    // Deleted rows still have no command. For an adapter built on DbDataAdapter,
                    // such a row makes Update throw and the transaction is rolled back.
                    objDocsDependencesDataAdapter.InsertCommand = objDocsDependences;
                    objDocsDependencesDataAdapter.Update(oDataSet);
                    // The commit is reached only when the adapter has processed every pending row
                    // without an exception.
                    objTransaction.Commit();
                }
            }
            catch (System.Exception error)
            {
                if (objTransaction != null)
                { objTransaction.Rollback(); }
                // This wraps the error the same way as Insert, with a different string-table
                // message, so callers can tell the operations apart by message only.
                throw new System.ApplicationException(App.Resources.StringTable.UpdateFailedMessage(), error);
            }
        }

        /// <summary>
        /// получить список документов
        /// </summary>
        /// <param name="sKUD">кус документа</param>
        /// <param name="iIdOrgBranch">ID филиала</param>
        /// <param name="iCountRecords">количество записей</param>
        /// <returns></returns>
        public App.Messages.DocumentDataSet SelectByCodeAndId(string sKUD, System.Guid iIdOrgBranch, int iCountRecords = 0)
        {
            // проверить входной параметр
            if (string.IsNullOrEmpty(sKUD))
            {
                // A null or empty code returns an empty data set without touching the database,
                // and the branch id and count are then ignored.
                return new App.Messages.DocumentDataSet();
            }

            System.Text.StringBuilder objQueryText = new System.Text.StringBuilder();
            // The row cap depends on the dialect. When the count is positive and the connection is
            // not PostgreSQL, the count is formatted into the opening clause. PostgreSQL gets the
            // plain opening clause and, further down, a trailing clause. For example, a count of 5
            // on PostgreSQL gives SelectClause plus LimitFormat formatted with 5. A count of 0 or
            // a negative count uses neither format.
            if (iCountRecords > 0 && !GARTARO.DBHelpers.DBCommandsHelper.IsPostgresql(Connection))
            {
                objQueryText.AppendFormat(App.Resources.StringTable.SelectTopFormat(), iCountRecords);
            }
            else
            {
                objQueryText.Append(App.Resources.StringTable.SelectClause());
            }
            // These fragments follow the opening clause in a fixed order. The same sequence, with
            // SelectPart13 and a different tail, is reused by GetById, GetByCode and GetByLabel.
            objQueryText.Append(App.Resources.StringTable.SelectPart02())
            .Append(App.Resources.StringTable.SelectPart03())
            .Append(App.Resources.StringTable.SelectPart04())
            .Append(App.Resources.StringTable.SelectPart05())
            .Append(App.Resources.StringTable.SelectPart06())
            .Append(App.Resources.StringTable.SelectPart07())
            .Append(App.Resources.StringTable.SelectPart08())
            .Append(App.Resources.StringTable.SelectPart09())
            .Append(App.Resources.StringTable.CommonQueryPart())
            .Append(App.Resources.StringTable.SelectPart11())
            .Append(App.Resources.StringTable.SelectPart12());
            // This is the PostgreSQL half of the cap. It must be appended after every other
            // fragment because it goes at the very end of the statement text.
            if (iCountRecords > 0 && GARTARO.DBHelpers.DBCommandsHelper.IsPostgresql(Connection))
            {
                objQueryText.AppendFormat(App.Resources.StringTable.LimitFormat(), iCountRecords);
            }
            try
            {
                using (System.Data.IDbCommand objDocsDependences = this.Connection.CreateCommand())
                {
                    objDocsDependences.CommandText = objQueryText.ToString();

                    // Unlike the name and number searches, the branch here comes from the caller,
                    // so any branch can be queried.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(objDocsDependences, App.Resources.StringTable.BranchIdParameter(), System.Data.DbType.Guid, iIdOrgBranch);
                    // The code goes through the string-table like-pattern format without any
                    // character substitution. This differs from the two search methods, which
                    // rewrite their input first.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(objDocsDependences, App.Resources.StringTable.CodeParameter(), System.Data.DbType.String, string.Format(App.Resources.StringTable.LikePatternFormat(), sKUD));

                    System.Data.IDbDataAdapter objDataAdapter = GARTARO.DBHelpers.DBCommandsHelper.GetAdapter(this.Connection);
                    objDataAdapter.TableMappings.Add(App.Resources.StringTable.SourceTableName(), App.Resources.StringTable.DataSetTableName());
                    App.Messages.DocumentDataSet oDataSet = new App.Messages.DocumentDataSet();
                    objDataAdapter.SelectCommand = objDocsDependences;
                    // Fill adds the rows that were found to a fresh data set. When no row matches,
                    // the set is returned with no rows rather than null.
                    objDataAdapter.Fill(oDataSet);
                    return oDataSet;
                }
            }
            catch (System.Exception error) { throw new System.ApplicationException(App.Resources.StringTable.SelectFailedMessage(), error); }
        }

        /// <summary>
        /// получить список документов
        /// </summary>
        /// <param name="sNumbers">номер документа</param>
        /// <param name="iCountRecords">количество записей</param>
        /// <returns></returns>
        public App.Messages.DocumentDataSet SearchByName(string sNumbers, int iCountRecords = 0)
        {
            // проверить входной параметр
            if (string.IsNullOrEmpty(sNumbers))
            {
                // A null or empty number returns an empty data set without a query.
                return new App.Messages.DocumentDataSet();
            }

            // обработка вх номера
            sNumbers = sNumbers.Trim(new char[] { ' ' });
            // The input is trimmed of spaces only, not tabs or other white space. Four
            // string-table substitutions then run in order, each working on the previous result,
            // so changing their order can change the output. A value of only spaces passes the
            // empty check, trims to an empty string and is still searched with an empty pattern.
            sNumbers = sNumbers.Replace(App.Resources.StringTable.EscapeSource1(), App.Resources.StringTable.EscapeTarget1())
                               .Replace(App.Resources.StringTable.EscapeSource2(), App.Resources.StringTable.EscapeTarget2())
                               .Replace(App.Resources.StringTable.CachedString950(), App.Resources.StringTable.EscapeTarget3())
                               .Replace(App.Resources.StringTable.EscapeSource4(), App.Resources.StringTable.EscapeTarget4());
            System.Text.StringBuilder objQueryText = new System.Text.StringBuilder();
            // The cap is chosen the same way as in SelectByCodeAndId, but with the number-search
            // opening formats.
            if (iCountRecords > 0 && !GARTARO.DBHelpers.DBCommandsHelper.IsPostgresql(Connection))
            {
                objQueryText.AppendFormat(App.Resources.StringTable.NumberSelectTopFormat(), iCountRecords);
            }
            else
            {
                objQueryText.Append(App.Resources.StringTable.NumberSelectClause());
            }
            // The column list has one version per dialect. IsPostgresql is asked again here and
            // twice more below, each time for the same connection.
            if (GARTARO.DBHelpers.DBCommandsHelper.IsPostgresql(Connection))
                objQueryText.Append(App.Resources.StringTable.NumberColumnsPostgresql());
            else
                objQueryText.Append(App.Resources.StringTable.NumberColumnsSqlServer());
            // The number search shares SelectPart03 to SelectPart05 with the other selects but
            // does not include CommonQueryPart, unlike SearchByNameLimited.
            objQueryText.Append(App.Resources.StringTable.NumberQueryPart03())
            .Append(App.Resources.StringTable.SelectPart03())
            .Append(App.Resources.StringTable.SelectPart04())
            .Append(App.Resources.StringTable.SelectPart05())
            .Append(App.Resources.StringTable.NumberQueryPart04())
            .Append(App.Resources.StringTable.NumberQueryPart05());

            // The filter fragment for the number pattern also differs by dialect, between the
            // shared fragments and the closing part.
            if (GARTARO.DBHelpers.DBCommandsHelper.IsPostgresql(Connection))
                objQueryText.Append(App.Resources.StringTable.NumberFilterPostgresql());
            else
                objQueryText.Append(App.Resources.StringTable.NumberFilterSqlServer());
            objQueryText.Append(App.Resources.StringTable.NumberQueryPart06());
            // For PostgreSQL, the cap is appended after the closing fragment so that it ends the
            // statement.
            if (iCountRecords > 0 && GARTARO.DBHelpers.DBCommandsHelper.IsPostgresql(Connection))
            {
                objQueryText.AppendFormat(App.Resources.StringTable.LimitFormat(), iCountRecords);
            }
            try
            {
                using (System.Data.IDbCommand objDocsDependences = this.Connection.CreateCommand())
                {
                    // The branch filter always uses the establishment id parsed at construction;
                    // no caller value can change it. Adding parameters before setting the command
                    // text is fine, since text and parameters are only read together when the
                    // adapter runs.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(objDocsDependences, App.Resources.StringTable.BranchIdParameter(), System.Data.DbType.Guid, this.establishmentId);
                    // The trimmed and rewritten number is wrapped in the same like-pattern format
                    // used for codes and names.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(objDocsDependences, App.Resources.StringTable.NumberParameter(), System.Data.DbType.String, string.Format(App.Resources.StringTable.LikePatternFormat(), sNumbers));
                    objDocsDependences.CommandText = objQueryText.ToString();

                    System.Data.IDbDataAdapter objDataAdapter = GARTARO.DBHelpers.DBCommandsHelper.GetAdapter(this.Connection);
                    objDataAdapter.TableMappings.Add(App.Resources.StringTable.SourceTableName(), App.Resources.StringTable.DataSetTableName());
                    App.Messages.DocumentDataSet oDataSet = new App.Messages.DocumentDataSet();
                    objDataAdapter.SelectCommand = objDocsDependences;
                    // Only the mapped table is filled. An empty result gives a data set with no
                    // rows.
                    objDataAdapter.Fill(oDataSet);
                    return oDataSet;
                }
            }
            catch (System.Exception error) { throw new System.ApplicationException(App.Resources.StringTable.SearchByNumberFailedMessage(), error); }
        }

        /// <summary>
        /// получить список документов по разруливающему номеру
        /// </summary>
        /// <param name="sKUD">разруливающий номер</param>
        /// <param name="iCountRecords">count of records</param>
        public App.Messages.DocumentDataSet SearchByNameLimited(string sKUD, int iCountRecords = 0)
        {
            // проверить входной параметр
            if (string.IsNullOrEmpty(sKUD))
            {
                // A null or empty name returns an empty data set without a query.
                return new App.Messages.DocumentDataSet();
            }

            // обработка вх номера
            sKUD = sKUD.Replace(App.Resources.StringTable.EscapeSource1(), App.Resources.StringTable.EscapeTarget1())
                               .Replace(App.Resources.StringTable.EscapeSource2(), App.Resources.StringTable.EscapeTarget2())
                               .Replace(App.Resources.StringTable.CachedString950(), App.Resources.StringTable.EscapeTarget3())
                               .Replace(App.Resources.StringTable.EscapeSource4(), App.Resources.StringTable.EscapeTarget4());
            // Unlike SearchByName, the input is not trimmed before the four substitutions above,
            // so leading or trailing spaces stay inside the search pattern.
            System.Text.StringBuilder objQueryText = new System.Text.StringBuilder();
            // The cap logic is the same as in the other searches, using the name-search opening
            // formats.
            if (iCountRecords > 0 && !GARTARO.DBHelpers.DBCommandsHelper.IsPostgresql(Connection))
            {
                objQueryText.AppendFormat(App.Resources.StringTable.NameSelectTopFormat(), iCountRecords);
            }
            else
            {
                objQueryText.Append(App.Resources.StringTable.NameSelectClause());
            }
            // Unlike the number search, this sequence includes CommonQueryPart before the filter
            // that depends on the dialect.
            objQueryText.Append(App.Resources.StringTable.NameQueryPart02())
            .Append(App.Resources.StringTable.SelectPart03())
            .Append(App.Resources.StringTable.SelectPart04())
            .Append(App.Resources.StringTable.SelectPart05())
            .Append(App.Resources.StringTable.NameQueryPart03())
            .Append(App.Resources.StringTable.NameQueryPart04())
            .Append(App.Resources.StringTable.CommonQueryPart());

            // The name filter fragment has one version for PostgreSQL and one for other
            // connections.
            if (GARTARO.DBHelpers.DBCommandsHelper.IsPostgresql(Connection))
                objQueryText.Append(App.Resources.StringTable.NameFilterPostgresql());
            else
                objQueryText.Append(App.Resources.StringTable.NameFilterSqlServer());
            objQueryText.Append(App.Resources.StringTable.NameQueryPart05());
            // For PostgreSQL, the trailing cap is appended after the closing fragment.
            if (iCountRecords > 0 && GARTARO.DBHelpers.DBCommandsHelper.IsPostgresql(Connection))
            {
                objQueryText.AppendFormat(App.Resources.StringTable.LimitFormat(), iCountRecords);
            }
            try
            {
                using (System.Data.IDbCommand objDocsDependences = this.Connection.CreateCommand())
                {
                    objDocsDependences.CommandText = objQueryText.ToString();
                    // The rewritten name is wrapped in the like-pattern format.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(objDocsDependences, App.Resources.StringTable.NameParameter(), System.Data.DbType.String, string.Format(App.Resources.StringTable.LikePatternFormat(), sKUD));
                    // As in SearchByName, the branch is the fixed establishment id.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(objDocsDependences, App.Resources.StringTable.BranchIdParameter(), System.Data.DbType.Guid, this.establishmentId);

                    System.Data.IDbDataAdapter objDataAdapter = GARTARO.DBHelpers.DBCommandsHelper.GetAdapter(this.Connection);
                    objDataAdapter.TableMappings.Add(App.Resources.StringTable.SourceTableName(), App.Resources.StringTable.DataSetTableName());
                    App.Messages.DocumentDataSet oDataSet = new App.Messages.DocumentDataSet();
                    objDataAdapter.SelectCommand = objDocsDependences;
                    objDataAdapter.Fill(oDataSet);
                    return oDataSet;
                }
            }
            catch (System.Exception error) { throw new System.ApplicationException(App.Resources.StringTable.SearchByNameFailedMessage(), error); }
        }

        /// <summary>
        /// получить документ зависимости по идентификатору
        /// </summary>
        public App.Messages.DocumentDataSet GetById(System.Guid iObjectId)
        {
            // This has no count handling and no dialect branch. The text is the shared select
            // sequence with SelectPart13 and CommonQueryPart, and the object-id filter closes it.
            System.Text.StringBuilder objQueryText = new System.Text.StringBuilder();
            objQueryText.Append(App.Resources.StringTable.SelectClause())
            .Append(App.Resources.StringTable.SelectPart02())
            .Append(App.Resources.StringTable.SelectPart03())
            .Append(App.Resources.StringTable.SelectPart04())
            .Append(App.Resources.StringTable.SelectPart05())
            .Append(App.Resources.StringTable.SelectPart06())
            .Append(App.Resources.StringTable.SelectPart07())
            .Append(App.Resources.StringTable.SelectPart08())
            .Append(App.Resources.StringTable.SelectPart13())
            .Append(App.Resources.StringTable.CommonQueryPart())
            .Append(App.Resources.StringTable.ObjectIdFilter());
            try
            {
                using (System.Data.IDbCommand objDocsDependences = this.Connection.CreateCommand())
                {
                    objDocsDependences.CommandText = objQueryText.ToString();
                    // An id with no matching row, including Guid.Empty, is still queried and
                    // simply yields an empty data set.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(objDocsDependences, App.Resources.StringTable.ObjectIdParameter(), System.Data.DbType.Guid, iObjectId);
                    App.Messages.DocumentDataSet oDataSet = new App.Messages.DocumentDataSet();
                    System.Data.IDbDataAdapter objDataAdapter = GARTARO.DBHelpers.DBCommandsHelper.GetAdapter(this.Connection);
                    // Setting SelectCommand before or after the table mapping makes no difference,
                    // as long as both are set before Fill.
                    objDataAdapter.SelectCommand = objDocsDependences;
                    objDataAdapter.TableMappings.Add(App.Resources.StringTable.SourceTableName(), App.Resources.StringTable.DataSetTableName());
                    objDataAdapter.Fill(oDataSet);
                    return oDataSet;
                }
            }
            catch (System.Exception error) { throw new System.ApplicationException(App.Resources.StringTable.SelectByIdFailedMessage(), error); }
        }

        /// <summary>
        /// проверка на существование документа
        /// </summary>
        public int CountByCode(string sKUD)
        {
            // This is one fixed query text with no dialect handling. There is no empty check, so a
            // null or empty code goes straight to the parameter helper.
            string sQueryText = App.Resources.StringTable.CountByCodeQuery();
            // There is no try/catch and no transaction here. Provider exceptions reach the caller
            // unwrapped, unlike in every other method of this class.
            using (System.Data.IDbCommand oCommand = this.Connection.CreateCommand())
            {
                oCommand.CommandText = sQueryText;
                GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(oCommand, App.Resources.StringTable.CodeParameter(), System.Data.DbType.String, sKUD);
                // ExecuteScalar returns the first column of the first row, or null when the query
                // returns no rows.
                object objResult = oCommand.ExecuteScalar();
                // When the helper reports the result as a database null, the method falls through
                // and returns 0.
                if (!GARTARO.DBHelpers.DBCommandsHelper.IsDbNull(objResult))
                {
                    // An unboxing cast only succeeds when the provider returns a boxed Int32. A
                    // boxed long or decimal makes it throw InvalidCastException.
                    return (int)objResult;
                }
                return 0;
            }
        }


        /// <summary>
        /// получить список документов
        /// </summary>
        public App.Messages.DocumentDataSet GetByCode(string sKUD)
        {
            // This is the same select sequence as GetById, but closed by the code filter, so the
            // code may match several rows.
            System.Text.StringBuilder objQueryText = new System.Text.StringBuilder();
            objQueryText.Append(App.Resources.StringTable.SelectClause())
            .Append(App.Resources.StringTable.SelectPart02())
            .Append(App.Resources.StringTable.SelectPart03())
            .Append(App.Resources.StringTable.SelectPart04())
            .Append(App.Resources.StringTable.SelectPart05())
            .Append(App.Resources.StringTable.SelectPart06())
            .Append(App.Resources.StringTable.SelectPart07())
            .Append(App.Resources.StringTable.SelectPart08())
            .Append(App.Resources.StringTable.SelectPart13())
            .Append(App.Resources.StringTable.CommonQueryPart())
            .Append(App.Resources.StringTable.CodeFilter());
            try
            {
                using (System.Data.IDbCommand objDocsDependences = this.Connection.CreateCommand())
                {
                    objDocsDependences.CommandText = objQueryText.ToString();
                    // The code is passed as given, with no like-pattern wrapping and no
                    // substitutions, unlike SelectByCodeAndId. The filter fragment alone decides
                    // how it is compared.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(objDocsDependences, App.Resources.StringTable.CodeParameter(), System.Data.DbType.String, sKUD);
                    App.Messages.DocumentDataSet oDataSet = new App.Messages.DocumentDataSet();
                    System.Data.IDbDataAdapter objDataAdapter = GARTARO.DBHelpers.DBCommandsHelper.GetAdapter(this.Connection);
                    objDataAdapter.TableMappings.Add(App.Resources.StringTable.SourceTableName(), App.Resources.StringTable.DataSetTableName());
                    objDataAdapter.SelectCommand = objDocsDependences;
                    objDataAdapter.Fill(oDataSet);
                    // The filled data set is returned to the caller, who owns it from then on.
                    return oDataSet;
                }
            }
            catch (System.Exception error) { throw new System.ApplicationException(App.Resources.StringTable.SelectFailedMessage(), error); }
        }

        /// <summary>
        /// получить список документов
        /// </summary>
        public App.Messages.DocumentDataSet GetByLabel(string sGuidNativeOtpravitel)
        {
            // This is the shared select sequence again, this time closed by the sender filter.
            System.Text.StringBuilder objQueryText = new System.Text.StringBuilder();
            objQueryText.Append(App.Resources.StringTable.SelectClause())
            .Append(App.Resources.StringTable.SelectPart02())
            .Append(App.Resources.StringTable.SelectPart03())
            .Append(App.Resources.StringTable.SelectPart04())
            .Append(App.Resources.StringTable.SelectPart05())
            .Append(App.Resources.StringTable.SelectPart06())
            .Append(App.Resources.StringTable.SelectPart07())
            .Append(App.Resources.StringTable.SelectPart08())
            .Append(App.Resources.StringTable.SelectPart13())
            .Append(App.Resources.StringTable.CommonQueryPart())
            .Append(App.Resources.StringTable.SenderFilter());
            try
            {
                using (System.Data.IDbCommand objDocsDependences = this.Connection.CreateCommand())
                {
                    objDocsDependences.CommandText = objQueryText.ToString();
                    // The sender value is bound as a plain string with no formatting, even though
                    // the method receives it as text rather than as a Guid.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(objDocsDependences, App.Resources.StringTable.SenderParameter(), System.Data.DbType.String, sGuidNativeOtpravitel);
                    App.Messages.DocumentDataSet oDataSet = new App.Messages.DocumentDataSet();
                    System.Data.IDbDataAdapter objDataAdapter = GARTARO.DBHelpers.DBCommandsHelper.GetAdapter(this.Connection);
                    objDataAdapter.TableMappings.Add(App.Resources.StringTable.SourceTableName(), App.Resources.StringTable.DataSetTableName());
                    objDataAdapter.SelectCommand = objDocsDependences;
                    // No matching sender gives an empty data set. Provider errors are wrapped with
                    // the sender-specific failure message.
                    objDataAdapter.Fill(oDataSet);
                    return oDataSet;
                }
            }
            catch (System.Exception error) { throw new System.ApplicationException(App.Resources.StringTable.SelectBySenderFailedMessage(), error); }
        }
    }
}
