/*
 * Reads one page of debtor rows, and the matching total count, from the database using SQL
 * assembled from string-table fragments. Both queries take optional arbitration-manager and
 * search-phrase filters and a date range that defaults to the current calendar month.
 * LoadDebtorsPage and CountDebtors build their clauses and parameters the same way, so a filter
 * added to one has to be added to the other to keep them consistent. The ICalculationService
 * members only delegate to the public methods, and database errors from either query are rethrown
 * as DataMappingException.
 */
namespace App.DebtorData2
{
    using System;
    using System.Linq;
    using System.Data;
    using App.DocumentScanning;
    using App.Audit;
    using DataSync;
    using App.Data4;
    using AmaCore;
    using static App.Resources.StringTable;

    public class DebtorProcedureAdapter : ICalculationService
    {
        protected readonly IDbConnection connection;
        protected readonly IDbTransaction transaction;
        /// <summary>
        /// Created once in the constructor and shared by every page load; its SelectCommand is
        /// replaced on each LoadDebtorsPage call.
        /// </summary>
        protected readonly IDbDataAdapter adapter;

        const string END_DATE_FILTER = "MP.closed = false AND (MP.procedure_finish >= @date1 OR MP.procedure_continue >= @date2) " +
                                       "AND MP.procedure_id <> '0000000B-0000-0000-0000-000000000000'";

        public DebtorProcedureAdapter(IDbConnection connection)
        {
            if (connection == null)
            {
                throw new ArgumentNullException(BRT());
            }
            this.connection = connection;
            adapter = DatabaseHelpers.CreateAdapter(connection);
            // Maps the source table name to the dataset table name, both from the string table, so
            // Fill loads into the table the dataset expects.
            adapter.TableMappings.Add(ui(), arJ());
        }

        public DebtorTable LoadDebtorsPage(int pageSize, int currentPage, string debtorSearchPhrase, Guid? arbitrManagerId, DateTime? startDt, DateTime? endDt)
        {
            var sql = Ejq();
            if (arbitrManagerId.HasValue)
            {
                sql += Ejn();
            }
            if (!string.IsNullOrEmpty(debtorSearchPhrase))
            {
                sql += EjR();
            }            
            // Page size and offset are written into the SQL as numbers; currentPage counts from 1,
            // so page 3 with size 20 gives offset 40.
            sql += Ejr() + EjS() + $"{pageSize}{Ejs()}{((currentPage - 1) * pageSize)}{aeE()}";
            // Without a start date the range becomes the current month, first to last day, and any
            // endDt passed in is replaced; a 30-day month gives the 1st to the 30th.
            if (!startDt.HasValue)
            {
                var month = DateTime.Now.Month;
                var year = DateTime.Now.Year;
                var daysInMonth = DateTime.DaysInMonth(year, month);
                startDt = new DateTime(year, month, 1);
                endDt = new DateTime(year, month, daysInMonth);
            }
            // Constraints are off so rows repeating a debtor id can be loaded; they are reduced to
            // one per id below.
            var ds = new DebtorTable()
            {
                EnforceConstraints = false
            };
            try
            {
                using (adapter.SelectCommand = connection.CreateCommand())
                {
                    adapter.SelectCommand.CommandText = sql;
                    // The start date is bound to three parameters and the end date to one; a given
                    // start with no end uses DateTime.MaxValue's date.
                    DbAdapterHelper.AddParameter(adapter.SelectCommand, EjP(), startDt.Value, DbType.Date);
                    DbAdapterHelper.AddParameter(adapter.SelectCommand, Ejp(), startDt.Value, DbType.Date);
                    DbAdapterHelper.AddParameter(adapter.SelectCommand, aQG(), startDt.Value, DbType.Date);
                    DbAdapterHelper.AddParameter(adapter.SelectCommand, abE(), endDt ?? DateTime.MaxValue.Date, DbType.Date);
                    if (arbitrManagerId.HasValue)
                    {
                        DbAdapterHelper.AddParameter(adapter.SelectCommand, CachedString746(), arbitrManagerId.Value, DbType.Guid);
                    }
                    if (!string.IsNullOrEmpty(debtorSearchPhrase))
                    {
                        // The search phrase is wrapped by a string-table format and bound as a
                        // parameter rather than spliced into the SQL.
                        DbAdapterHelper.AddParameter(adapter.SelectCommand, aoX(), string.Format(acY(), debtorSearchPhrase), DbType.String);
                    }

                    adapter.Fill(ds);

                    // group rows by id and take the first row of each group
                    var distinctDs = new DebtorTable();
                    // Only the first row per id is kept, so a page can hold fewer rows than
                    // pageSize; Take trims each row to the new table's column count, since the
                    // filled table may carry extra columns.
                    foreach (var grp in ds.A.GroupBy(x => x.A))
                    {
                        var row = grp.FirstOrDefault();
                        if (row != null)
                        {
                            distinctDs.A.Rows.Add(row.ItemArray.Take(distinctDs.A.Columns.Count).ToArray());
                        }
                    }

                    return distinctDs;
                }
            }
            catch (Exception e)
            {
                // The original exception is kept as the inner exception.
                throw new DataMappingException(e.Message, e);
            }
        }

        public int CountDebtors(string debtorSearchPhrase, Guid? arbitrManagerId, DateTime? startDt, DateTime? endDt)
        {
            var sql = EjT();
            if (arbitrManagerId.HasValue)
            {
                sql += Ejn();
            }
            if (!string.IsNullOrEmpty(debtorSearchPhrase))
            {
                sql += EjR();
            }
            sql += Ejt();
            // Same default range as in LoadDebtorsPage.
            if (!startDt.HasValue)
            {
                var month = DateTime.Now.Month;
                var year = DateTime.Now.Year;
                var daysInMonth = DateTime.DaysInMonth(year, month);
                startDt = new DateTime(year, month, 1);
                endDt = new DateTime(year, month, daysInMonth);
            }
            try
            {
                using (var selectCommand = connection.CreateCommand())
                {
                    selectCommand.CommandText = sql;
                    DbAdapterHelper.AddParameter(selectCommand, EjP(), startDt.Value, DbType.Date);
                    DbAdapterHelper.AddParameter(selectCommand, Ejp(), startDt.Value, DbType.Date);
                    DbAdapterHelper.AddParameter(selectCommand, aQG(), startDt.Value, DbType.Date);
                    DbAdapterHelper.AddParameter(selectCommand, abE(), endDt ?? DateTime.MaxValue.Date, DbType.Date);
                    if (arbitrManagerId.HasValue)
                    {
                        DbAdapterHelper.AddParameter(selectCommand, CachedString746(), arbitrManagerId.Value, DbType.Guid);
                    }
                    if (!string.IsNullOrEmpty(debtorSearchPhrase))
                    {
                        DbAdapterHelper.AddParameter(selectCommand, aoX(), string.Format(acY(), debtorSearchPhrase), DbType.String);
                    }
                    return Convert.ToInt32(selectCommand.ExecuteScalar());
                }
            }
            catch (Exception e)
            {
                throw new DataMappingException(e.Message, e);
            }


        }

        /// <summary>
        /// Holds no resources and does nothing; Reset calls it.
        /// </summary>
        public void Release()
        {

        }

        /// <summary>
        /// These interface members are explicit, so they are reachable only through an
        /// ICalculationService reference.
        /// </summary>
        DebtorTable ICalculationService.Calculate(int pageSize, int currentPage, string debtorSearchPhrase, Guid? arbitrManagerId, DateTime? startDt, DateTime? endDt)
        {
            return LoadDebtorsPage(pageSize, currentPage, debtorSearchPhrase, arbitrManagerId, startDt, endDt);
        }

        int ICalculationService.CountMatches(string debtorSearchPhrase, Guid? arbitrManagerId, DateTime? startDt, DateTime? endDt)
        {
            return CountDebtors(debtorSearchPhrase, arbitrManagerId, startDt, endDt);
        }

        void ICalculationService.Reset()
        {
            Release();
        }
    }
}
