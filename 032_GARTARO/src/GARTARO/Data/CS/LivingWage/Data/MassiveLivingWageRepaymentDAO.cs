/*
 * Lists debtors who receive the living wage, belong to the 'Физическое лицо' category, have an
 * open procedure still running in the period, and have no living-wage payment recorded in that
 * period. The factory picks the implementation from the connection type. The OleDb implementation
 * first loads candidate debtors into a dictionary keyed by debtor id. It then queries which
 * debtors were paid in the period and removes them from that dictionary. Both public readers reuse
 * the dictionary while the search text, manager and period stay the same, and ClearCache makes the
 * next call query again.
 */
using OBVEVO.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DB = OBVEVO.Data.DB;

namespace GARTARO.Data.CS.LivingWage.Data {
    public static class MassiveLivingWageRepaymentDAOFactory {
        public static IMassiveLivingWageRepaymentDAO Create(IDbConnection dbConnection) {
            // OleDb connections get the class below and Npgsql connections get the PG variant; any
            // other connection type yields null.
            if (Common.IsOleDbConnection(dbConnection))
            {
                return new MSAMassiveLWRepaymentDAO(dbConnection);
            } else if (Common.IsNpgsqlConnection(dbConnection))
            {
                return new PGMassiveLWRepaymentDAO(dbConnection);
            }
            return null;
        }
    }

    public class MSAMassiveLWRepaymentDAO : IMassiveLivingWageRepaymentDAO
    {
        protected readonly IDbConnection _conn;
        protected readonly IDbTransaction _tr;
        protected readonly IDbDataAdapter dataAdapter;

        public MSAMassiveLWRepaymentDAO(IDbConnection conn)
        {
            if (conn == null)
            {
                throw new ArgumentNullException("Не указано подключение");
            }
            this._conn = conn;
            this.dataAdapter = Common.CreateDataAdapter(conn);
            // With this mapping, Fill writes its default result table, named "Table", into the
            // Deptor table of the typed data set instead of adding a new table.
            this.dataAdapter.TableMappings.Add("Table", "Deptor");
        }
        /// <summary>
        /// These four filter values and the dictionary form a single-entry cache: a call with the
        /// same filter reuses the dictionary, and a call with any other filter rebuilds it.
        /// </summary>
        private string _lastQuery;
        private Guid? _lastManagerId;
        private DateTime? _lastDateStart;
        private DateTime? _lastDateEnd;
        private Dictionary<Guid, DeptorDS.DeptorRow> _dictDebtors = new Dictionary<Guid, DeptorDS.DeptorRow>();
        /// <summary>
        /// Both queries share this condition. Both placeholders are bound to the period start, so a
        /// procedure qualifies when it is not closed and its finish or continuation date is on or
        /// after that start.
        /// </summary>
        private const string CONDITION_PART_PGSA
            = "MP.closed = false AND (MP.procedure_finish >= @date1 OR MP.procedure_continue >= @date2) AND MP.procedure_id <> {0000000B-0000-0000-0000-000000000000}";
        /// <summary>
        /// Получение должников с привязкой к ведущему менеджеру
        /// которые не имеют выплат за указанный период
        /// </summary>
        /// <exception cref="DAOException"></exception>
        private void GetDebtorsWithoutLivingWageRepayments(string query, Guid? managerId, DateTime? dateStart, DateTime? dateEnd)
        {
            try
            {
                // Without a start date, the period becomes the whole current month, for example
                // day 1 to day 30 in a 30-day month. A start date given without an end date makes
                // dateEnd.Value below throw, and that surfaces as DAOException.
                if (!dateStart.HasValue)
                {
                    var currentMonth = DateTime.Now.Month;
                    var currentYear = DateTime.Now.Year;
                    var daysInCurrentMonth = DateTime.DaysInMonth(currentYear, currentMonth);
                    dateStart = new DateTime(currentYear, currentMonth, 1);
                    dateEnd = new DateTime(currentYear, currentMonth, daysInCurrentMonth);
                }

                var sqlPart1
                    = "SELECT D.*, MP.manproc_id as _manproc_id " +
                      "FROM Deptor as D INNER JOIN ManagerProcedure as MP ON MP.deptor_id = D.deptor_id " +
                      "WHERE " + CONDITION_PART_PGSA + " AND D.is_receive_living_wage = true AND D.category = 'Физическое лицо'";

                if (managerId.HasValue)
                {
                    sqlPart1 += " AND MP.manager_id = @manager_id";
                }
                if (!string.IsNullOrEmpty(query))
                {
                    sqlPart1 += " AND D.fullname LIKE @query";
                }
                // The latest procedure comes first, using the continuation date when present and
                // otherwise the finish date. Together with the duplicate check below, this keeps,
                // for a debtor with several procedures, the row of the most recent one and its
                // _manproc_id.
                sqlPart1 += " ORDER BY IIF(MP.procedure_continue IS NOT NULL, MP.procedure_continue, MP.procedure_finish) DESC;";

                // Parameters are added in the order their placeholders appear in the SQL, because
                // OleDb binds parameters by position rather than by name.
                using (var dbCmd = dataAdapter.SelectCommand = _conn.CreateCommand())
                {
                    dataAdapter.SelectCommand.CommandText = sqlPart1;

                    dataAdapter.SelectCommand.AddParameterWithValue("@date1", dateStart.Value, DbType.Date);
                    dataAdapter.SelectCommand.AddParameterWithValue("@date2", dateStart.Value, DbType.Date);
                    if (managerId.HasValue)
                    {
                        dataAdapter.SelectCommand.AddParameterWithValue("@manager_id", managerId.Value, DbType.Guid);
                    }
                    if (!string.IsNullOrEmpty(query))
                    {
                        dataAdapter.SelectCommand.AddParameterWithValue("@query", string.Format("%{0}%", query), DbType.String);
                    }

                    //Выборка полного набора должников
                    var ds = new DeptorDS();
                    // Constraints are switched off so that rows the join repeats for one debtor
                    // load without constraint errors; the repeats are dropped just below.
                    ds.EnforceConstraints = false;
                    dataAdapter.Fill(ds);
                    foreach (var dr in ds.Deptor)
                    {
                        // Only the first row per debtor is kept. The dictionary is not cleared
                        // here; the public callers clear it before calling.
                        if (!_dictDebtors.ContainsKey(dr.deptor_id))
                        {
                            _dictDebtors.Add(dr.deptor_id, dr);
                        }
                    }
                }

                //Получение id должников, по которым были совершены выплаты за выбранный период
                var sqlPart2
                    = "SELECT DISTINCT MP.deptor_id " +
                      "FROM (AccountTransaction as ACT INNER JOIN Account as A ON A.account_id = ACT.account_id) " +
                      "INNER JOIN ManagerProcedure as MP ON MP.manproc_id = A.manproc_id " +
                      "WHERE " + CONDITION_PART_PGSA + " AND ACT.category = 'Выплата прожиточного минимума' AND ACT.payment_date BETWEEN @date_start AND @date_end";

                if (managerId.HasValue)
                {
                    sqlPart2 += " AND MP.manager_id = @manager_id";
                }

                // The parameters follow the same positional order as the SQL: the two condition
                // dates, the period bounds, then the optional manager id. Removing an id that is
                // not in the dictionary does nothing, so no name filter is needed here.
                using (var dbCmd = _conn.CreateCommand())
                {
                    dbCmd.CommandText = sqlPart2;

                    dbCmd.AddParameterWithValue("@date1", dateStart.Value, DbType.Date);
                    dbCmd.AddParameterWithValue("@date2", dateStart.Value, DbType.Date);
                    dbCmd.AddParameterWithValue("@date_start", dateStart.Value, DbType.Date);
                    dbCmd.AddParameterWithValue("@date_end", dateEnd.Value, DbType.Date);
                    if (managerId.HasValue)
                    {
                        dbCmd.AddParameterWithValue("@manager_id", managerId.Value, DbType.Guid);
                    }

                    using (var dr = dbCmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            var deptorId = dr.GetGuid(0);

                            if (_dictDebtors.ContainsKey(deptorId))
                            {
                                _dictDebtors.Remove(deptorId);
                            }
                        }
                    }
                }                
            }
            catch (Exception ex)
            {
                // Any failure, including a conversion or parameter error, is rethrown as
                // DAOException with the original as the inner exception.
                throw new DAOException(ex.Message, ex);
            }
        }

        public DeptorDS GetDebtorsWithoutLivingWageRepayments(int limit, int page, string query, Guid? managerId, DateTime? dateStart, DateTime? dateEnd)
        {
            // The data is reloaded when any filter differs from the cached one or the dictionary
            // is empty, so an empty result queries again on every call.
            if (_lastQuery != query || _lastManagerId != managerId || _lastDateStart != dateStart || _lastDateEnd != dateEnd || _dictDebtors.Count == 0)
            {
                _dictDebtors.Clear();

                GetDebtorsWithoutLivingWageRepayments(query, managerId, dateStart, dateEnd);

                _lastQuery = query;
                _lastManagerId = managerId;
                _lastDateStart = dateStart;
                _lastDateEnd = dateEnd;
            }
            DeptorDS deptors = new DeptorDS();
            // Pages are one-based: page 3 with limit 10 skips 20 entries and takes the next 10,
            // and page 1 or lower skips nothing.
            foreach (var kvp in _dictDebtors.Skip((page - 1) * limit).Take(limit))
            {
                // Values are copied into a new row of a fresh data set, so the cached rows stay in
                // their own table.
                deptors.Deptor.Rows.Add(kvp.Value.ItemArray);
            }

            return deptors;
        }
        public int GetResultCount(string query, Guid? managerId, DateTime? dateStart, DateTime? dateEnd)
        {
            // This is the same cache check as in the page method, so counting and then paging with
            // the same filter runs the queries once.
            if (_lastQuery != query || _lastManagerId != managerId || _lastDateStart != dateStart || _lastDateEnd != dateEnd || _dictDebtors.Count == 0)
            {
                _dictDebtors.Clear();

                GetDebtorsWithoutLivingWageRepayments(query, managerId, dateStart, dateEnd);

                _lastQuery = query;
                _lastManagerId = managerId;
                _lastDateStart = dateStart;
                _lastDateEnd = dateEnd;
            }

            return _dictDebtors.Count;
        }

        /// <summary>
        /// An empty dictionary fails the cache check, so the next read goes back to the database.
        /// </summary>
        public void ClearCache()
        {
            _dictDebtors.Clear();
        }
    }
}
