/*
 * Loads the same report data set as DataSetLoader, but with its own query texts and one extra
 * step. After completed groups are deleted, a second query fills the detail table of a separate
 * data set. Qualifying rows from it are copied into the result's amdq table before unlinked rows
 * are pruned and row fields are assigned. Each builder concatenates StringTable fragments, and the
 * fragment order is the statement text, so the sequence must not be rearranged.
 */
using App.Resources;
using System;
using System.Data;
using System.Linq;
using System.Text;

namespace Addresses
{
    public class ReportDataLoader : global::App.Records.DataSetLoader
    {
        public ReportDataLoader(IDbConnection connection) : base(connection) { }

        /// <summary>
        /// Opens and closes with the same fragments as the base header query, but puts EUQ where
        /// the base has a longer middle run.
        /// </summary>
        protected override string BuildHeaderSql()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.duZ());
            sql.Append(StringTable.duz());
            sql.Append(StringTable.dVA());
            sql.Append(StringTable.Clk());
            sql.Append(StringTable.EUQ());
            sql.Append(StringTable.CachedString772());
            sql.Append(StringTable.dVC());
            sql.Append(StringTable.dVc());
            sql.Append(StringTable.dVD());
            return sql.ToString();
        }

        /// <summary>
        /// Follows the base line query except for its middle, which is replaced by EUQ as in the
        /// header override.
        /// </summary>
        protected override string BuildLineSql()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.dVd());
            sql.Append(StringTable.dVE());
            sql.Append(StringTable.dVe());
            sql.Append(StringTable.duz());
            sql.Append(StringTable.dVF());
            sql.Append(StringTable.Clk());
            sql.Append(StringTable.EUQ());
            sql.Append(StringTable.CachedString772());
            sql.Append(StringTable.dVC());
            sql.Append(StringTable.dVc());
            sql.Append(StringTable.dVD());
            return sql.ToString();
        }

        /// <summary>
        /// Differs from the base detail query in its middle and closing fragments; the result goes
        /// into the tL table.
        /// </summary>
        protected override string BuildDetailSql()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.acP());
            sql.Append(StringTable.dVf());
            sql.Append(StringTable.dVG());
            sql.Append(StringTable.dVg());
            sql.Append(StringTable.EUq());
            sql.Append(StringTable.EUR());
            sql.Append(StringTable.Clk());
            sql.Append(StringTable.EUr());
            sql.Append(StringTable.CachedString772());
            sql.Append(StringTable.dVC());
            sql.Append(StringTable.EUS());
            sql.Append(StringTable.dVJ());
            sql.Append(StringTable.dVf());
            sql.Append(StringTable.dVj());
            return sql.ToString();
        }


        /// <summary>
        /// Matches BuildDetailSql except that EUs follows the second fragment, EUT replaces EUr and
        /// EUt replaces the final dVj. Only Load uses it, and only for the separate data set.
        /// </summary>
        private string BuildOutstandingDetailSql()
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.acP());
            sql.Append(StringTable.dVf());
            sql.Append(StringTable.EUs());
            sql.Append(StringTable.dVg());
            sql.Append(StringTable.EUq());
            sql.Append(StringTable.EUR());
            sql.Append(StringTable.Clk());
            sql.Append(StringTable.EUT());
            sql.Append(StringTable.CachedString772());
            sql.Append(StringTable.dVC());
            sql.Append(StringTable.EUS());
            sql.Append(StringTable.dVJ());
            sql.Append(StringTable.dVf());
            sql.Append(StringTable.EUt());
            return sql.ToString();
        }


        /// <summary>
        /// Repeats the base pipeline step by step instead of calling base.Load, so that
        /// ImportOutstandingRows can run between DeleteCompletedGroups and DeleteUnlinkedRows.
        /// Imported rows therefore escape the completed-group deletion and are present when
        /// DeleteUnlinkedRows and AssignRowFields run.
        /// </summary>
        public override global::Reports.a Load(Guid id, DateTime? onDate = null)
        {

            global::Reports.a result = new global::Reports.a();
            global::Reports.CreditorRelations.AddRelations(result);
            FillTable(BuildLineSql(), result, StringTable.tg(), id, onDate);
            FillTable(BuildHeaderSql(), result, StringTable.aFB(), id, onDate);
            FillTable(BuildDetailSql(), result, StringTable.tL(), id, onDate);

            FillSummary(result);
            DeleteCompletedGroups(result);

            // A separate data set keeps outstanding rows out of result until each one has passed
            // the checks in ImportOutstandingRows.
            global::Reports.a outstanding = new global::Reports.a();
            FillTable(BuildOutstandingDetailSql(), outstanding, StringTable.tL(), id, onDate);

            ImportOutstandingRows(result, outstanding);
            DeleteUnlinkedRows(result);
            AssignRowFields(result);
            return result;
        }



        /// <summary>
        /// Copies rows of source.amdq with d above zero into target.amdq. A row whose aw() is true
        /// is copied only when its own V is 0. Any other row is copied only when no row in its O
        /// group has a non-zero V. For example, two rows with O=7 and V values 0 and 0 are both
        /// copied, but if one had V=3 neither would be.
        /// </summary>
        private static void ImportOutstandingRows(global::Reports.a target, global::Reports.a source)
        {

            // Deferred query, so it is evaluated again on every FirstOrDefault lookup in the loop
            // below.
            var groups = (from r in source.amdq where r.aw() == false select r).GroupBy(x => x.O);

            foreach (var row in from r in source.amdq where r.d > 0.00m select r)
            {
                if (row.aw())
                {
                    if (row.V != 0)
                    {
                        continue;
                    }
                }
                else
                {
                    var group = groups.FirstOrDefault(r => r.Key == row.O);

                    if (group == null || (from r in @group where r.V != 0 select r).Any())
                    {
                        continue;
                    }
                }

                // The change is made on the source row before ImportRow, so the copy in target
                // carries e = 0.
                if (row.e != 0.00m)
                {
                    row.e = 0.00m;
                }
                target.amdq.ImportRow(row);
            }
        }

        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(ReportDataLoader));
    }
}
