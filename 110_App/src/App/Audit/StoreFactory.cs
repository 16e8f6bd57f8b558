/*
 * Chooses a debtor-listing service by database connection type and provides the OLE DB
 * implementation, which caches debtors who are due a living-wage calculation. SqlWageStore runs
 * two queries in LoadDebtors. The first fills an in-memory dictionary with matching debtors. The
 * second removes those already paid in the period. GetPage and CountDebtors both read that shared
 * dictionary and reload it only when the filter or manager differs from the last load, or when it
 * is empty. ClearCache, reached through ICalculationService.Reset, empties it so the next call
 * queries the database again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using App.Data4;
using App.DocumentScanning;
using DataSync;

namespace App.Audit
{
    /// <summary>
    /// Создает хранилище должников в зависимости от типа подключения.
    /// </summary>
    public static class StoreFactory
    {
        /// <summary>
        /// The OLE DB check runs before the Postgres check, so a connection matching both gets
        /// SqlWageStore.
        /// </summary>
        public static ICalculationService Create(System.Data.IDbConnection connection)
        {
            if (DatabaseHelpers.IsOleDb(connection))
            {
                return new App.DebtorData2.SqlWageStore(connection);
            }

            if (DatabaseHelpers.IsPostgres(connection))
            {
                return new App.DebtorData2.DebtorProcedureAdapter(connection);
            }

            // Any other connection type yields no service, so the caller gets null.
            return null;
        }
    }
}

namespace App.DebtorData2
{
    using App.Audit;

    /// <summary>
    /// Хранилище должников для расчета прожиточного минимума (OLE DB).
    /// </summary>
    public class SqlWageStore : ICalculationService
    {
        protected readonly System.Data.IDbConnection connection;
        protected readonly System.Data.IDbTransaction transaction;
        /// <summary>
        /// Created once in the constructor from the connection; LoadDebtors replaces its
        /// SelectCommand on every load.
        /// </summary>
        protected readonly System.Data.IDbDataAdapter adapter;

        /// <summary>
        /// Cache keyed by the Guid in each row's A value, filled by LoadDebtors and enumerated in
        /// order by GetPage for paging.
        /// </summary>
        System.Collections.Generic.Dictionary<Guid, DebtorTable.DebtorRow> debtors = new System.Collections.Generic.Dictionary<Guid, DebtorTable.DebtorRow>();

        /// <summary>
        /// The filter and manager of the last load; together with an empty cache they decide
        /// whether GetPage or CountDebtors reloads.
        /// </summary>
        string lastFilter;
        Guid? lastManagerId;

        #region Конструкторы

        public SqlWageStore(System.Data.IDbConnection dbConnection)
        {
            // Checked before CreateAdapter is called, so a null connection fails here and not
            // inside the helper.
            if (dbConnection == null) throw new ArgumentNullException("connection");

            this.connection = dbConnection;
            this.adapter = DatabaseHelpers.CreateAdapter(dbConnection);
            // Maps the default source table name "Table" to the DebtorTable member named
            // "GetDebtorsByProcedures", so Fill writes into that table and not into a new one.
            this.adapter.TableMappings.Add("Table", "GetDebtorsByProcedures");
        }

        #endregion

        #region Методы

        #region Get

        /// <summary>
        /// Загрузить должников за месяц.
        /// </summary>
        /// <param name="filter">Фамилия, Имя и/или Отчество.</param>
        /// <param name="managerId">Идентификатор управляющего.</param>
        /// <param name="dateFrom">Начало периода.</param>
        /// <param name="dateTo">Конец периода.</param>
        private void LoadDebtors(string filter, Guid? managerId, DateTime? dateFrom, DateTime? dateTo)
        {
            // Any failure in either query is rethrown as DataMappingException with the same
            // message and the original as inner exception.
            try
            {
                // The default period is applied only when dateFrom is null, and then dateTo is
                // replaced as well. For example, in a 31-day month the range is day 1 to day 31 at
                // midnight. A dateFrom passed without dateTo leaves the period open at its end.
                if (dateFrom == null)
                {
                    var now = DateTime.Now;
                    int m = now.Month;
                    int y = now.Year;
                    int d = DateTime.DaysInMonth(y, m);

                    dateFrom = new System.DateTime(y, m, 1);
                    dateTo = new System.DateTime(y, m, d);
                }

                // Both @date1 and @date2 are bound to dateFrom below, so a procedure qualifies
                // when either its finish date or its continue date falls on or after the period
                // start.
                string commandText = "SELECT D.*, MP.manproc_id as _manproc_id FROM Deptor as D INNER JOIN ManagerProcedure as MP ON MP.deptor_id = D.deptor_id WHERE MP.closed = false" +
                    " AND (MP.procedure_finish >= @date1 OR MP.procedure_continue >= @date2) " +
                    " AND MP.procedure_id <> {0000000B-0000-0000-0000-000000000000}" +
                    " AND D.is_receive_living_wage = true AND D.category = 'Физическое лицо'";

                // This condition is appended after the date conditions, and @id is added after the
                // date parameters below. The order matters because OLE DB binds placeholders by
                // position, not by name.
                if (managerId != null)
                {
                    commandText += " AND MP.manager_id = @id";
                }

                // A null or empty filter adds no name condition and so matches every name.
                if (!string.IsNullOrEmpty(filter))
                {
                    commandText += " AND D.fullname LIKE @filter";
                }

                // The newest procedure date comes first, using procedure_continue when present and
                // procedure_finish otherwise.
                commandText += " ORDER BY IIF(MP.procedure_continue IS NOT NULL, MP.procedure_continue, MP.procedure_finish) DESC";

                IDbCommand selectCommand;
                // The command is assigned to the adapter and disposed by the using block once Fill
                // and the row copy finish.
                this.adapter.SelectCommand = selectCommand = this.connection.CreateCommand();
                using (selectCommand)
                {
                    this.adapter.SelectCommand.CommandText = commandText;
                    DbAdapterHelper.AddParameter(adapter.SelectCommand, "@date1", dateFrom.Value, DbType.Date);
                    DbAdapterHelper.AddParameter(adapter.SelectCommand, "@date2", dateFrom.Value, DbType.Date);

                    if (managerId != null)
                    {
                        DbAdapterHelper.AddParameter(adapter.SelectCommand, "@id", managerId.Value, DbType.Guid);
                    }

                    if (!string.IsNullOrEmpty(filter))
                    {
                        // The filter is wrapped for a substring match; for example "Иван" becomes
                        // "%Иван%" and matches that text anywhere in fullname.
                        DbAdapterHelper.AddParameter(adapter.SelectCommand, "@filter", string.Format("%{0}%", filter), DbType.String);
                    }

                    var dataSet = new DebtorTable();
                    // Constraints are off because the join returns one row per open procedure. A
                    // debtor with two procedures therefore appears twice in the result.
                    dataSet.EnforceConstraints = false;

                    this.adapter.Fill(dataSet);

                    foreach (DebtorTable.DebtorRow row in dataSet.A)
                    {
                        // For a duplicate debtor the first row is kept, which under the ORDER BY
                        // is the one with the latest procedure date.
                        if (!this.debtors.ContainsKey(row.A))
                        {
                            this.debtors.Add(row.A, row);
                        }
                    }
                }

                // Debtors paid a living wage in the period, returned by this second query, are
                // removed from the cache by the GUID in their first column. It uses the same dates
                // and manager filter as the first query.
                commandText = "SELECT DISTINCT MP.deptor_id FROM (AccountTransaction as ACT INNER JOIN Account as A ON A.account_id = ACT.account_id)" +
                    " INNER JOIN ManagerProcedure as MP ON MP.manproc_id = A.manproc_id WHERE MP.closed = false" +
                    " AND (MP.procedure_finish >= @date1 OR MP.procedure_continue >= @date2) " +
                    " AND MP.procedure_id <> {0000000B-0000-0000-0000-000000000000}" +
                    " AND ACT.category = 'Выплата прожиточного минимума' AND ACT.payment_date BETWEEN @date3 AND @date4";

                if (managerId != null)
                {
                    commandText += " AND MP.manager_id = @id";
                }

                // The parameters below are added in the order @date1, @date2, @date3, @date4, @id,
                // the same order as their placeholders in the text, as positional OLE DB binding
                // requires.
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = commandText;
                    DbAdapterHelper.AddParameter(command, "@date1", dateFrom.Value, DbType.Date);
                    DbAdapterHelper.AddParameter(command, "@date2", dateFrom.Value, DbType.Date);
                    DbAdapterHelper.AddParameter(command, "@date3", dateFrom.Value, DbType.Date);
                    // With no dateTo the upper bound of the payment date becomes
                    // DateTime.MaxValue.Date, so every payment from dateFrom onward counts.
                    DbAdapterHelper.AddParameter(command, "@date4", dateTo ?? DateTime.MaxValue.Date, DbType.Date);

                    if (managerId != null)
                    {
                        DbAdapterHelper.AddParameter(command, "@id", managerId.Value, DbType.Guid);
                    }

                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var debtorId = reader.GetGuid(0);
                            // Remove on a Guid that is not cached does nothing, so a paid debtor
                            // that the first query did not return is harmless.
                            this.debtors.Remove(debtorId);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(ex.Message, ex);
            }
        }

        /// <summary>
        /// Получить страницу должников.
        /// </summary>
        /// <param name="pageSize">Количество должников для страницы.</param>
        /// <param name="page">Номер страницы.</param>
        /// <param name="filter">Фамилия, Имя и/или Отчество.</param>
        /// <param name="managerId">Идентификатор управляющего.</param>
        /// <param name="dateFrom">Начало периода.</param>
        /// <param name="dateTo">Конец периода.</param>
        /// <returns>Информация о должниках.</returns>
        public DebtorTable GetPage(int pageSize, int page, string filter, Guid? managerId, DateTime? dateFrom = null, DateTime? dateTo = null)
        {
            // Dates are not compared, so a call with the same filter and manager but other dates
            // reuses the cached rows. The cache is cleared first because LoadDebtors only adds
            // rows.
            if (filter != this.lastFilter || managerId != this.lastManagerId || this.debtors.Count == 0)
            {
                this.debtors.Clear();

                this.LoadDebtors(filter, managerId, dateFrom, dateTo);
                this.lastFilter = filter;
                this.lastManagerId = managerId;
            }

            var result = new DebtorTable();
            // The page number is 1-based. For example, page 2 with pageSize 10 skips 10 entries
            // and takes the next 10. A page past the end gives an empty table.
            foreach (var item in this.debtors.Skip((page - 1) * pageSize).Take(pageSize))
            {
                // The row's values are copied into a new row of the result table instead of
                // attaching the cached row itself.
                result.A.Rows.Add(item.Value.ItemArray);
            }

            return result;
        }

        /// <summary>
        /// Получить количество должников.
        /// </summary>
        /// <param name="filter">Фамилия, Имя и/или Отчество.</param>
        /// <param name="managerId">Идентификатор управляющего.</param>
        /// <param name="dateFrom">Начало периода.</param>
        /// <param name="dateTo">Конец периода.</param>
        /// <returns>Количество должников.</returns>
        public int CountDebtors(string filter, Guid? managerId, DateTime? dateFrom = null, DateTime? dateTo = null)
        {
            // Same reload rule as GetPage, so whichever of the two runs first fills the cache for
            // the other.
            if (filter != this.lastFilter || managerId != this.lastManagerId || this.debtors.Count == 0)
            {
                this.debtors.Clear();

                this.LoadDebtors(filter, managerId, dateFrom, dateTo);
                this.lastFilter = filter;
                this.lastManagerId = managerId;
            }

            return this.debtors.Count;
        }

        /// <summary>
        /// Очистить кэш должников.
        /// </summary>
        public void ClearCache()
        {
            // With the dictionary empty, the next GetPage or CountDebtors takes the reload branch.
            this.debtors.Clear();
        }

        /// <summary>
        /// The explicit interface members only forward to the public methods, so both paths share
        /// one cache.
        /// </summary>
        DebtorTable ICalculationService.Calculate(int pageSize, int page, string filter, Guid? managerId, DateTime? dateFrom, DateTime? dateTo)
        {
            return GetPage(pageSize, page, filter, managerId, dateFrom, dateTo);
        }

        int ICalculationService.CountMatches(string filter, Guid? managerId, DateTime? dateFrom, DateTime? dateTo)
        {
            return CountDebtors(filter, managerId, dateFrom, dateTo);
        }

        void ICalculationService.Reset()
        {
            ClearCache();
        }
        #endregion
        #endregion
    }
}
