/*
 * Queries the database for individual debtors in open manager procedures who receive a living wage
 * but have no living-wage payment transaction in a date range, one page at a time, and counts the
 * same set. Both queries share the same filters: an optional manager id, an optional
 * case-insensitive substring match on the full name, and a date range that defaults to the current
 * calendar month. The SQL uses PostgreSQL syntax (DISTINCT ON, ILIKE). The list method fills a
 * DeptorDS through the adapter built in the constructor, whose result table is mapped to Deptor.
 * Errors from either query are wrapped in DAOException.
 */
using System;
using System.Linq;
using System.Data;
using OBVEVO.Data;
using System.Collections.Generic;

namespace GARTARO.Data.CS
{
	namespace LivingWage.Data
	{
		public class PGMassiveLWRepaymentDAO : IMassiveLivingWageRepaymentDAO
		{
			protected readonly IDbConnection _conn;
			protected readonly IDbTransaction transaction;
			/// <summary>
			/// Shared across calls. Each list call assigns a fresh SelectCommand, which the using
			/// block then disposes.
			/// </summary>
			protected readonly IDbDataAdapter dataAdapter;

			/// <summary>
			/// A procedure counts as open when it is not closed and its finish or continue date
			/// falls on or after the given dates, with one fixed procedure id excluded.
			/// </summary>
			private const string OpenProcedureCondition = "MP.closed = false AND (MP.procedure_finish >= @date1 OR " + "MP.procedure_continue >= @date2) AND MP.procedure_id <> " + "'0000000B-0000-0000-0000-000000000000'";

			public PGMassiveLWRepaymentDAO(IDbConnection conn)
			{
				if (conn == null)
				{
					throw new ArgumentNullException("Не указано подключение");
				}
				_conn = conn;
				// The "Table" mapping makes Fill put the result rows into the Deptor table of the
				// data set.
				dataAdapter = Common.CreateDataAdapter(conn);
				dataAdapter.TableMappings.Add("Table", "Deptor");
			}

			/// <summary>
			/// page starts at 1: limit 20 and page 3 give LIMIT 20 OFFSET 40.
			/// </summary>
			public DeptorDS GetDebtorsWithoutLivingWageRepayments(int limit, int page, string query, Guid? managerId, DateTime? dateStart, DateTime? dateEnd)
			{
				// The outer filter repeats the open-procedure conditions from OpenProcedureCondition, so changing one
				// copy without the other makes the list disagree with the count.
				string cmdText = "SELECT * FROM (SELECT DISTINCT ON (D.deptor_id) D.*, MP.manproc_id as _manproc_id, " + "MP.procedure_continue, MP.procedure_finish " + "FROM Deptor as D" + " INNER JOIN ManagerProcedure as MP ON MP.deptor_id = D.deptor_id " + "WHERE MP.closed = false AND (MP.procedure_finish >= @date1 OR " + "MP.procedure_continue >= @date2) AND MP.procedure_id <> " + "'0000000B-0000-0000-0000-000000000000' AND D.is_receive_living_wage = true AND " + "D.category = 'Физическое лицо' AND MP.deptor_id " + "NOT IN (SELECT DISTINCT MP.deptor_id FROM AccountTransaction as AСT " + "INNER JOIN Account as A ON A.account_id = AСT.account_id INNER JOIN ManagerProcedure as MP " + "ON MP.manproc_id = A.manproc_id WHERE MP.closed = false AND " + "(MP.procedure_finish >= @date1 OR " + "MP.procedure_continue >= @date2) AND MP.procedure_id <> " + "'0000000B-0000-0000-0000-000000000000' AND AСT.category = 'Выплата прожиточного минимума' AND " + "AСT.payment_date BETWEEN @date_start AND @date_end)";
				// The manager and name filters are appended after the NOT IN subquery has closed,
				// so they apply to the outer D and MP only and not to the payment subquery.
				if (managerId.HasValue)
				{
					cmdText += " AND MP.manager_id = @manager_id";
				}
				if (!string.IsNullOrEmpty(query))
				{
					cmdText += " AND D.fullname ILIKE @query";
				}
				// DISTINCT ON keeps one row per debtor, the first in the procedure order, before the
				// page is cut, so a debtor with several procedures takes one place on a page.
				cmdText += " ORDER BY D.deptor_id, MP.procedure_continue DESC, MP.procedure_finish DESC) as D1 ORDER BY procedure_continue DESC, procedure_finish DESC ";
				// limit and the computed offset are written into the text as integers, not as
				// parameters.
				cmdText = cmdText + " LIMIT " + (limit).ToString() + " OFFSET " + ((page - 1) * limit).ToString() + ";";
				// With no start date, both ends are reset to the current month even if an end date
				// was passed. In a 30-day month the range runs from day 1 to day 30, and BETWEEN
				// includes both ends.
				if (!dateStart.HasValue)
				{
					int currentMonth = DateTime.Now.Month;
					int currentYear = DateTime.Now.Year;
					int countDayInMonth = DateTime.DaysInMonth(currentYear, currentMonth);
					dateStart = new DateTime(currentYear, currentMonth, 1);
					dateEnd = new DateTime(currentYear, currentMonth, countDayInMonth);
				}
				DeptorDS result = new DeptorDS();
				// Constraints are off because the joined columns _manproc_id, procedure_continue
				// and procedure_finish are not part of the Deptor table.
				result.EnforceConstraints = false;
				try
				{
					using (dataAdapter.SelectCommand = _conn.CreateCommand())
					{
						dataAdapter.SelectCommand.CommandText = cmdText;
						// @date1 and @date2 both get the range start, so a procedure is open for
						// this query if its finish or continue date is on or after the first day
						// of the range.
						dataAdapter.SelectCommand.AddParameterWithValue("@date1", dateStart.Value, DbType.Date);
						dataAdapter.SelectCommand.AddParameterWithValue("@date2", dateStart.Value, DbType.Date);
						dataAdapter.SelectCommand.AddParameterWithValue("@date_start", dateStart.Value, DbType.Date);
						dataAdapter.SelectCommand.AddParameterWithValue("@date_end", dateEnd.Value, DbType.Date);
						if (managerId.HasValue)
						{
							dataAdapter.SelectCommand.AddParameterWithValue("@manager_id", managerId.Value, DbType.Guid);
						}
						if (!string.IsNullOrEmpty(query))
						{
							// The search text is wrapped in % on both sides, so "ova" matches any
							// full name containing it, in any letter case.
							dataAdapter.SelectCommand.AddParameterWithValue("@query", string.Format("{0}{1}{0}", '%', query), DbType.String);
						}
						dataAdapter.Fill(result);
						DeptorDS deptorDS = result;
						// Each kept row is copied with only as many leading values as the Deptor
						// table defines columns. The procedure columns come after D.* in the
						// select, so they are dropped from the copy.
						DeptorDS fullResult = new DeptorDS();
						IEnumerable<DeptorDS.DeptorRow> deptorRows = deptorDS.Deptor;
						Func<DeptorDS.DeptorRow, Guid> keySelector = (DeptorDS.DeptorRow x) => x.deptor_id;
						// The query already returns one row per debtor; grouping by deptor_id keeps
						// the first row of each group, which follows the ORDER BY.
						IEnumerable<IGrouping<Guid, DeptorDS.DeptorRow>> deptorRowGroups = deptorRows.GroupBy(keySelector);
						foreach (IGrouping<Guid, DeptorDS.DeptorRow> item in deptorRowGroups)
						{
							DeptorDS.DeptorRow deptorRow = item.FirstOrDefault<DeptorDS.DeptorRow>();
							if (deptorRow != null)
							{
								fullResult.Deptor.Rows.Add(deptorRow.ItemArray.Take<object>(fullResult.Deptor.Columns.Count).ToArray());
							}
						}
						return fullResult;
					}
				}
				catch (Exception ex)
				{
					throw new DAOException(ex.Message, ex);
				}
			}

			/// <summary>
			/// Applies the same filters without paging and returns the number of distinct debtors,
			/// which is meant for sizing the pages of the list method.
			/// </summary>
			public int GetResultCount(string query, Guid? managerId, DateTime? dateStart, DateTime? dateEnd)
			{
				// The payment subquery matches the list query's, so a debtor paid under any open
				// procedure is neither listed nor counted.
				string cmdText = "SELECT COUNT(*) FROM " + "(SELECT DISTINCT D.deptor_id FROM Deptor as D" + " INNER JOIN ManagerProcedure as MP ON MP.deptor_id = D.deptor_id WHERE " + "MP.closed = false AND (MP.procedure_finish >= @date1 OR " + "MP.procedure_continue >= @date2) AND MP.procedure_id <> " + "'0000000B-0000-0000-0000-000000000000' AND D.is_receive_living_wage = true AND " + "D.category = 'Физическое лицо' AND MP.deptor_id " + "NOT IN (SELECT DISTINCT MP.deptor_id FROM AccountTransaction as AСT " + "INNER JOIN Account as A ON A.account_id = AСT.account_id INNER JOIN ManagerProcedure as MP " + "ON MP.manproc_id = A.manproc_id WHERE MP.closed = false AND " + "(MP.procedure_finish >= @date1 OR " + "MP.procedure_continue >= @date2) AND MP.procedure_id <> " + "'0000000B-0000-0000-0000-000000000000' AND AСT.category = 'Выплата прожиточного минимума' AND " + "AСT.payment_date BETWEEN @date_start AND @date_end)";
				if (managerId.HasValue)
				{
					cmdText += " AND MP.manager_id = @manager_id";
				}
				if (!string.IsNullOrEmpty(query))
				{
					cmdText += " AND D.fullname ILIKE @query";
				}
				// Closes the derived table after the optional filters.
				cmdText += ") as D1;";
				// Same month default as in the list method.
				if (!dateStart.HasValue)
				{
					int currentMonth = DateTime.Now.Month;
					int currentYear = DateTime.Now.Year;
					int countDayInMonth = DateTime.DaysInMonth(currentYear, currentMonth);
					dateStart = new DateTime(currentYear, currentMonth, 1);
					dateEnd = new DateTime(currentYear, currentMonth, countDayInMonth);
				}
				try
				{
					using (IDbCommand command = _conn.CreateCommand())
					{
						command.CommandText = cmdText;
						command.AddParameterWithValue("@date1", dateStart.Value, DbType.Date);
						command.AddParameterWithValue("@date2", dateStart.Value, DbType.Date);
						command.AddParameterWithValue("@date_start", dateStart.Value, DbType.Date);
						command.AddParameterWithValue("@date_end", dateEnd.Value, DbType.Date);
						if (managerId.HasValue)
						{
							command.AddParameterWithValue("@manager_id", managerId.Value, DbType.Guid);
						}
						if (!string.IsNullOrEmpty(query))
						{
							command.AddParameterWithValue("@query", string.Format("{0}{1}{0}", '%', query), DbType.String);
						}
						// COUNT(*) comes back as a 64-bit value, and Convert.ToInt32 narrows it to
						// int.
						return Convert.ToInt32(command.ExecuteScalar());
					}
				}
				catch (Exception ex)
				{
					throw new DAOException(ex.Message, ex);
				}
			}

			/// <summary>
			/// The class keeps no cached data, so the body is empty.
			/// </summary>
			public void ClearCache()
			{
			}
		}
	}
}
