/*
 * Builds a Reports.a data set for one id and an optional date. Load fills the line, header and
 * detail tables, then fills a summary table. It next deletes groups of amdq rows whose U sum meets
 * their e, and A and B rows left without related rows. Finally it copies B values from b into
 * matching amdq rows. FillTable and FillSummary share the inherited adapter, pointing its
 * SelectCommand at a new command for each fill. The builders and pruning steps are virtual so that
 * subclasses can change queries and insert steps.
 */
using App.Resources;
using System;
using System.Linq;
using System.Data;
using System.Text;
using System.Data.Common;

namespace App.Records
{
    public class DataSetLoader : global::App.ClaimQueries.DbAdapterBase, global::App.Messages.IDataSetLoader<global::Reports.a>
    {

        /// <summary>
        /// Maps each of the four filled table names to itself, so Fill writes into the data set
        /// table of the same name.
        /// </summary>
        public DataSetLoader(global::System.Data.IDbConnection connection) : base(connection)
        {
            adapter.TableMappings.Add(StringTable.tg(), StringTable.tg());
            adapter.TableMappings.Add(StringTable.aFB(), StringTable.aFB());
            adapter.TableMappings.Add(StringTable.tL(), StringTable.tL());
            adapter.TableMappings.Add(StringTable.aRX(), StringTable.aRX());
        }


        /// <summary>
        /// Runs one query into tableName. With a date, the date is always bound as duW, and also as
        /// aHH when the SQL text contains aHH. Without a date, the fragments duw and duX are cut
        /// from the text instead. The id is always bound last as a Guid. Any failure, including a
        /// failed cast of the adapter to DbDataAdapter, is logged and rethrown with the original as
        /// inner exception.
        /// </summary>
        protected void FillTable(string sql, global::Reports.a dataSet, string tableName, System.Guid id, DateTime? onDate)
        {
            try
            {
                global::System.Data.IDbCommand command;
                // The new command becomes the adapter's select command and is disposed when the
                // using block ends.
                adapter.SelectCommand = command = connection.CreateCommand();
                using (command)
                {
                    adapter.SelectCommand.CommandText = sql;

                    if (onDate != null)
                    {
                        if (sql.Contains(StringTable.aHH()))
                        {
                            global::App.ClaimQueries.DbCommandExtensions.AddParameterWithValue(adapter.SelectCommand, StringTable.aHH(), DbType.DateTime, onDate.Value, parameterExtension);
                        }
                        global::App.ClaimQueries.DbCommandExtensions.AddParameterWithValue(adapter.SelectCommand, StringTable.duW(), DbType.DateTime, onDate.Value, parameterExtension);
                    }
                    else
                    {
                        adapter.SelectCommand.CommandText = adapter.SelectCommand.CommandText.Replace(StringTable.duw(), String.Empty);
                        adapter.SelectCommand.CommandText = adapter.SelectCommand.CommandText.Replace(StringTable.duX(), String.Empty);
                    }

                    global::App.ClaimQueries.DbCommandExtensions.AddParameterWithValue(adapter.SelectCommand, StringTable.LocalText649(), DbType.Guid, id, parameterExtension);
                    ((global::System.Data.Common.DbDataAdapter)adapter).Fill(dataSet, tableName);
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.dux(), ex);
                throw new Exception(StringTable.duY(), ex);
            }
        }


        /// <summary>
        /// Fills aRX with a fixed query that takes no parameters; errors are logged and wrapped the
        /// same way as in FillTable.
        /// </summary>
        protected void FillSummary(global::Reports.a dataSet)
        {
            try
            {
                global::System.Data.IDbCommand command;
                adapter.SelectCommand = command = connection.CreateCommand();
                using (command)
                {
                    adapter.SelectCommand.CommandText = StringTable.CachedString16285();

                    ((global::System.Data.Common.DbDataAdapter)adapter).Fill(dataSet, StringTable.aRX());
                }
            }
            catch (Exception ex)
            {
                log.ErrorFormat(StringTable.duy(), ex);
                throw new Exception(StringTable.duy(), ex);
            }
        }


        /// <summary>
        /// For each amdq row whose av() is false, finds the first b row whose A equals the row's n
        /// and copies its B into u. For example, a row with n=5 takes B from the first b row with
        /// A=5. Rows with no match keep their current u.
        /// </summary>
        protected void AssignRowFields(global::Reports.a dataSet)
        {
            foreach (var row in (from r in dataSet.amdq where r.av() == false select r))
            {
                var link = (from e in dataSet.b where e.A == row.n select e).FirstOrDefault();

                if (link != null)
                {
                    row.u = link.B;
                }
            }
        }


        /// <summary>
        /// Fragment order is the statement text; ReportDataLoader's override keeps the same opening
        /// and closing fragments.
        /// </summary>
        protected virtual string BuildHeaderSql()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.duZ());
            sql.Append(StringTable.duz());
            sql.Append(StringTable.dVA());
            sql.Append(StringTable.Clk());
            sql.Append(StringTable.nx());
            sql.Append(StringTable.nx());
            sql.Append(StringTable.dVa());
            sql.Append(StringTable.aB());
            sql.Append(StringTable.aDi());
            sql.Append(StringTable.dVB());
            sql.Append(StringTable.aDi());
            sql.Append(StringTable.dVb());
            sql.Append(StringTable.aB());
            sql.Append(StringTable.CachedString772());
            sql.Append(StringTable.dVC());
            sql.Append(StringTable.dVc());
            sql.Append(StringTable.dVD());
            return sql.ToString();
        }

        /// <summary>
        /// After its own opening fragments, shares the middle and closing run with BuildHeaderSql;
        /// the result goes into tg.
        /// </summary>
        protected virtual string BuildLineSql()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.dVd());
            sql.Append(StringTable.dVE());
            sql.Append(StringTable.dVe());
            sql.Append(StringTable.duz());
            sql.Append(StringTable.dVF());
            sql.Append(StringTable.Clk());
            sql.Append(StringTable.nx());
            sql.Append(StringTable.nx());
            sql.Append(StringTable.dVa());
            sql.Append(StringTable.aB());
            sql.Append(StringTable.aDi());
            sql.Append(StringTable.dVB());
            sql.Append(StringTable.aDi());
            sql.Append(StringTable.dVb());
            sql.Append(StringTable.aB());
            sql.Append(StringTable.CachedString772());
            sql.Append(StringTable.dVC());
            sql.Append(StringTable.dVc());
            sql.Append(StringTable.dVD());
            return sql.ToString();
        }

        /// <summary>
        /// Detail query for the tL table; FillTable's date handling applies to it just as to the
        /// other two queries.
        /// </summary>
        protected virtual string BuildDetailSql()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.acP());
            sql.Append(StringTable.dVf());
            sql.Append(StringTable.dVG());
            sql.Append(StringTable.dVg());
            sql.Append(StringTable.dVE());
            sql.Append(StringTable.dVF());
            sql.Append(StringTable.dVH());
            sql.Append(StringTable.dVh());
            sql.Append(StringTable.Clk());
            sql.Append(StringTable.nx());
            sql.Append(StringTable.nx());
            sql.Append(StringTable.dVa());
            sql.Append(StringTable.aB());
            sql.Append(StringTable.aDi());
            sql.Append(StringTable.dVB());
            sql.Append(StringTable.aDi());
            sql.Append(StringTable.dVb());
            sql.Append(StringTable.aB());
            sql.Append(StringTable.CachedString772());
            sql.Append(StringTable.dVC());
            sql.Append(StringTable.dVI());
            sql.Append(StringTable.dVi());
            sql.Append(StringTable.dVJ());
            sql.Append(StringTable.dVf());
            sql.Append(StringTable.dVj());
            return sql.ToString();
        }


        /// <summary>
        /// Groups amdq rows with aw() false by O and deletes a whole group when its U sum reaches
        /// the e of the group's first row. For example, U values 40 and 60 are deleted against
        /// e=100 but kept against e=120. Rows with aw() true are never touched. GroupBy reads all
        /// its input before returning the first group, so marking rows Deleted does not disturb the
        /// loop. AcceptChanges then removes those rows from the table.
        /// </summary>
        protected virtual void DeleteCompletedGroups(global::Reports.a dataSet)
        {
            foreach (var group in (from r in dataSet.amdq where r.aw() == false select r).GroupBy(x => x.O))
            {
                var total = group.Sum(r => r.U);
                var required = group.First().e;
                if (total >= required)
                {
                    foreach (var row in group)
                    {
                        row.Delete();
                    }
                }
            }
            dataSet.amdq.AcceptChanges();
        }

        /// <summary>
        /// Deletes A rows for which GetClaimRows returns nothing and commits that, then does the
        /// same for B rows with GetCreditorRows. The A deletions are therefore committed before any
        /// B row is tested.
        /// </summary>
        protected virtual void DeleteUnlinkedRows(global::Reports.a dataSet)
        {
            foreach (var registry in (from r in dataSet.A where !global::Reports.CreditorRelations.GetClaimRows(r).Any() select r))
            {
                registry.Delete();
            }
            dataSet.A.AcceptChanges();

            foreach (var creditor in (from r in dataSet.B where !global::Reports.CreditorRelations.GetCreditorRows(r).Any() select r))
            {
                creditor.Delete();
            }
            dataSet.B.AcceptChanges();
        }


        /// <summary>
        /// Relations are added before any table is filled. The steps run in this order because each
        /// one works on what the earlier ones left: completed groups go before unlinked rows are
        /// tested, and AssignRowFields sees only surviving rows.
        /// </summary>
        public virtual global::Reports.a Load(Guid id, DateTime? onDate = null)
        {
            global::Reports.a result = new global::Reports.a();
            global::Reports.CreditorRelations.AddRelations(result);
            FillTable(BuildLineSql(), result, StringTable.tg(), id, onDate);
            FillTable(BuildHeaderSql(), result, StringTable.aFB(), id, onDate);
            FillTable(BuildDetailSql(), result, StringTable.tL(), id, onDate);

            FillSummary(result);
            DeleteCompletedGroups(result);
            DeleteUnlinkedRows(result);
            AssignRowFields(result);
            return result;
        }

        /// <summary>
        /// Used by FillTable and FillSummary to log failures before rethrowing.
        /// </summary>
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(DataSetLoader));
    }
}
