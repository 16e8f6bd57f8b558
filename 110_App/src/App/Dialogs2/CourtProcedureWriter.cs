/*
 * Turns one court procedure record into at most one follow-up task row and inserts it inside the
 * caller's transaction. WriteProcedure fills a fresh TaskDataSet through FillTask. FillTask skips
 * debtors whose IsPhysical is false, and dates that are missing, unparsable or more than five days
 * old. Otherwise it sets a deadline five days later through PeriodCalendar. SaveTasks then sends
 * the added row through a data adapter whose only command is an insert. The connection is kept for
 * the writer's lifetime, and the transaction passed in must belong to it.
 */
namespace App.Dialogs2
{
	using OBVEVO.Domain.Procedures;
	using System;
	using System.Data;
	using System.Text;
	using AmaCore;
	using App.DocumentScanning;
	using App.Quarters;
	using App.Resources;


    internal class CourtProcedureWriter
    {
        /// <summary>
        /// Supplied by the caller and not opened or closed here; SaveTasks creates its command on
        /// it.
        /// </summary>
        private IDbConnection connection;
        public CourtProcedureWriter(IDbConnection connection) => this.connection = connection;

        /// <summary>
        /// otherGuid ends up in the task row's D column. tr is attached to the insert, so the new
        /// task commits or rolls back with the caller's other work.
        /// </summary>
        public void WriteProcedure(CourtProcedureInfo AM_Proc, Guid otherGuid, IDbTransaction tr)
        {
            var ds = new TaskDataSet();
            this.FillTask(ds, AM_Proc, otherGuid);
            // FillTask can return without adding its row: for a non-physical debtor, when no date
            // parses, or when the date is too old. SaveTasks runs only when ds.A.f is above zero.
            if (ds.A.f > 0)
            {
                this.SaveTasks(ds, tr);
            }
        }

        /// <summary>
        /// Each Added row in ds.A goes through the insert built below. The adapter has no update or
        /// delete command, so the only rows it handles are the new ones FillTask adds.
        /// </summary>
        private void SaveTasks(TaskDataSet ds, IDbTransaction tr)
        {
            var strSql = new StringBuilder();
            strSql.Append(StringTable.Cmb());
            strSql.Append(StringTable.CmC());
            strSql.Append(StringTable.Cmc());
            strSql.Append(StringTable.CmD());
            strSql.Append(StringTable.bFy());
            strSql.Append(StringTable.Cmd());
            strSql.Append(StringTable.CmE());
            strSql.Append(StringTable.Cme());
            strSql.Append(StringTable.aB());
            try
            {
                using (var cmd = this.connection.CreateCommand())
                {
                    cmd.CommandText = strSql.ToString();
                    cmd.Transaction = tr;

                    // Every parameter is bound by source column name with size 0, so the adapter
                    // copies that column of each row into it before executing.
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.Xb(), DbType.Guid, 0, StringTable.XC());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.abD(), DbType.Int16, 0, StringTable.vy());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.adV(), DbType.Int16, 0, StringTable.CmF());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.adv(), DbType.DateTime, 0, StringTable.Cmf());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.CmG(), DbType.Guid, 0, StringTable.Cmg());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.CmH(), DbType.DateTime, 0, StringTable.Cmh());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.CmI(), DbType.String, 0, StringTable.cs());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.Cmi(), DbType.String, 0, StringTable.CmJ());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.Cmj(), DbType.Boolean, 0, StringTable.CmK());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.Cmk(), DbType.Boolean, 0, StringTable.CmL());
                    DatabaseHelpers.AddSizedParameter(cmd, StringTable.CachedString754(), DbType.Guid, 0, StringTable.adq());
                    var adapter = DatabaseHelpers.CreateAdapter(this.connection);
                    adapter.InsertCommand = cmd;
                    // Maps source table ui() onto dataset table aSn(); Update(ds) relies on this
                    // mapping to find the rows to insert.
                    adapter.TableMappings.Add(StringTable.ui(), StringTable.aSn());
                    adapter.Update(ds);
                }
            }
            catch (Exception ex)
            {
                // Any failure is rethrown as a plain Exception with message Cml() and the original
                // as InnerException.
                throw new Exception(StringTable.Cml(), ex);
            }
        }

        private void FillTask(TaskDataSet ds, CourtProcedureInfo AM_Proc, Guid otherGuid)
        {
            // Non-physical debtors get no task row and therefore no insert.
            if (!AM_Proc.Debtor.IsPhysical)
            {
                return;
            }

            // H() creates the row without adding it to the table. Each early return below leaves
            // it detached, so nothing is saved for it.
            var taskRow = ds.A.H();
            taskRow.A = Guid.NewGuid();
            taskRow.a = 9;
            taskRow.b = AM_Proc.ManProcId;

            DateTime deadline = new DateTime();
            bool found = false;
            // DateResolution is preferred. OrderDate is used only when DateResolution is empty or
            // fails to parse, and parsing follows the current culture.
            if (!string.IsNullOrEmpty(AM_Proc.DateResolution) && DateTime.TryParse(AM_Proc.DateResolution, out deadline))
            {
                found = true;
            }
            else if (!string.IsNullOrEmpty(AM_Proc.OrderDate) && DateTime.TryParse(AM_Proc.OrderDate, out deadline))
            {
                found = true;
            }

            // With today's midnight as T, a date at T minus 5 days is kept and a date at T minus 6
            // days is dropped, along with the case where neither string parsed.
            if (!found || deadline < DateTime.Now.Date.AddDays(-5))
            {
                return;
            }

            // The calendar is built from the active folder in AppConfig, and AddDays2 moves the
            // deadline five days on by its own rules.
            var wh = new PeriodCalendar(AppConfig.k().ActiveFolder());

            var day = wh.AddDays2(deadline, 5);

            // DateTime.MinValue from AddDays2 means no result, so the code falls back to five
            // plain calendar days: day N becomes day N+5.
            if (day == DateTime.MinValue)
            {
                deadline = deadline.AddDays(5);
            }
            else
            {
                deadline = day;
            }

            taskRow.e = deadline;
            taskRow.D = otherGuid;
            taskRow.c = false;
            taskRow.E = false;
            taskRow.F = 1;
            taskRow.B = DateTime.Now;
            // Comparing ProcedureType with the Guid parsed from LocalText595 picks which of two
            // fragments ends the task text. The same Guid is one of the keys ResolveStatusText in
            // CaseStore handles.
            var isFopBankruptcy = AM_Proc.ProcedureType == new Guid(StringTable.LocalText595());
            // The deadline is formatted as a short date in the current culture, followed by the
            // debtor's ShortName and the chosen fragment.
            taskRow.d = string.Format(StringTable.aeC(), deadline.ToShortDateString(), AM_Proc.Debtor.ShortName, (isFopBankruptcy ? StringTable.LocalText596() : StringTable.LocalText594()));
            // Only here is the row added to ds.A, making it the single Added row SaveTasks can
            // insert.
            ds.A.A(taskRow);
        }
    }
}
