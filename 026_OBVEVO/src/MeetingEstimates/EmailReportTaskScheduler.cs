/*
 * Creates a background task that emails quarterly reports to creditors, once the configured number
 * of days before the quarter end has been reached. CreateEmailReportTask checks the date and loads
 * the calling user and their optional manager.
 * GetReportsForSendingReportsToCreditorsByEmailForDaysBefore then selects unflagged Ready,
 * Approved or Sent reports for the quarter end, using SQL fragments built by the IN-condition
 * helpers. The chosen Report objects are wrapped in a mass action. In one transaction each report
 * row is flagged and the task row is inserted. Outcome messages go to the fail callback, while
 * exceptions are logged and passed to failed.
 */
using GARTARO.BackgroundTasks.Controllers;
using GARTARO.BackgroundTasks.DAO;
using GARTARO.DBHelpers;
using log4net;
using OBVEVO.Data;
using OBVEVO.DataExchange;
using OBVEVO.Domain.BackgroundTasks;
using OBVEVO.SharpUtils;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using OBVEVO.Domain.MassReport;

namespace MeetingEstimates
{
	internal partial class EmailReportTaskScheduler
	{
		private static readonly ILog _log = LogManager.GetLogger(typeof(WordReportTaskScheduler));

		/// <summary>
		/// Returns silently when the days-before setting is unset. Each early exit (date not
		/// reached, no user, no reports) and the success notice are passed to fail. The failed
		/// callback only receives the message for an exception caught below, which is also logged.
		/// </summary>
		public static void CreateEmailReportTask(
			DataTransferSettings settings,
			Action start,
			Action<string> fail,
			Action<string> failed
		)
		{
			// Declared outside the try so the catch can reach it; it stays null for any failure
			// before BeginTransaction, and then no rollback is attempted.
			IDbTransaction trans = null;
			try
			{
				if (!settings.BackgroundTasksSettings.AutomaticSendingReportsToCreditorsByEmailForDaysBefore.HasValue)
					return;

				#region Проверка условий для формирования

				// The task may be created only from EndDate minus the configured days onward.
				// Example: for a quarter ending 31 March and a setting of 10, the threshold is 21
				// March, so a run on 20 March stops with the not-yet message and a run on 21 March
				// or later continues.
				var currQuarter = QuarterHelper.GetQuarterByDate(DateTime.Now);
				if (DateTime.Now < currQuarter.EndDate.AddDays(-settings.BackgroundTasksSettings.AutomaticSendingReportsToCreditorsByEmailForDaysBefore.Value))
				{
					const string message = "Дата формирования задачи ещё не наступила";
					fail(message);
					return;
				}
				#endregion

				// One connection is shared by the user lookup, the report query, the flag updates
				// and the task insert; disposing it at the end of the block closes it on every
				// path.
				using (IDbConnection conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
				{
					#region Подготовка к формированию

					// данные о пользователе
					var userDS = OBVEVO.Data.BO.UserBO.GetById(settings.UserId, conn);
					// An unknown user id yields an empty table and ends the run; otherwise only
					// the first row is used.
					if (userDS.User.Count == 0)
					{
						const string message = "Не удалось определить пользователя";
						fail(message);
						return;
					}
					var userRow = userDS.User.First();

					// данные об арбитражном управляющем
					Guid managerId = userRow.Ismanager_idNull() ? Guid.Empty : userRow.manager_id;

					// данные процедуры, для которых происходит формирование
					var reports = GetReportsForSendingReportsToCreditorsByEmailForDaysBefore(conn, currQuarter.EndDate, managerId);
					// The query received Guid.Empty when the user has no manager_id, which drops
					// the manager filter so reports of every manager qualify; an empty result also
					// covers the case where every matching report was already flagged by an
					// earlier run.
					if (reports.Count == 0)
					{
						const string message = "Не удалось определить процедуры для обработки";
						fail(message);
						return;
					}

					#endregion

					// The in-memory flag is set before the mass action is built, so the Report
					// objects converted into the task payload already carry the value that the
					// UPDATE below writes to the database.
					reports.ForEach(report => report.ReportInfo.IsAddedInBackgroundTask = true);

					// формируем объект отчетов для массового формирования
					var massReportAction = GetMassReportAction(reports.Select(x => x.ReportInfo).ToList());

					// создаём задачу
					var backgroundTask = BackgroundTasksController.NewInfo(userRow.user_id, 
                                                                           TaskOperationType.SendingReportToCreditorsViaEmail,
                                                                           BackgroundTasksController.ConvertTo(massReportAction, ReportStatus.CreditorSent));
					// The transaction starts only after the task object is built, so it spans just
					// the database writes: the per-report flags and the task insert are committed
					// together, and an exception in any of them skips Commit.
					trans = conn.BeginTransaction();

					// отчетам добавляем статус IsAddedInBackgroundTask = 1 (true), чтобы при повторном выполнении задачи, в выборку не попадали отчеты
					foreach (var report in massReportAction.ReportList)
					{
						// Each update is enlisted in the transaction; ReportId is the report_id
						// read from the joined Report row.
						SetBackgroundTaskStatusToReport(conn, report.ReportId, trans);
					}
					// добавляем задачу в базу
					BackgroundTasksDAO.DoInsert(conn, backgroundTask, trans);

					trans.Commit();

					const string successMessage = "Успешно создали задачу на отправку отчета на эл.почту кредиторов";

					// The success notice goes to fail, the same callback as the skip messages
					// above; failed is kept for the catch below.
					fail(successMessage);
				}
			}
			catch (Exception exception)
			{
				if (trans != null)
				{
					// The connection is already closed here, which discards an uncommitted transaction.
					try
					{
						trans.Rollback();
					}
					catch (Exception rollbackException)
					{
						// A rollback failure is only logged as a warning, so the original
						// exception is still reported through failed and logged as an error.
						_log.Warn("Не удалось откатить транзакцию", rollbackException);
					}
				}

				const string message = "Произошла ошибка при создании задачи на отправку отчета на эл.почту кредиторов";
				failed(message);
				_log.Error(message, exception);
			}
		}
		
		/// <summary>
		/// Wraps the given list as a mass action whose ReportAction is CreditorSent, assigning the
		/// list itself rather than a copy; the caller passes the same status to ConvertTo.
		/// </summary>
		private static MassReportAction GetMassReportAction(List<Report> reportList)
		{
			return new MassReportAction
			{
				ReportList = reportList,
				IsMassAction = true,
				ReportAction = ReportStatus.CreditorSent
			};
		}

		/// <summary>
		/// Reads the reader to its end and returns the non-NULL Guids of one column, so NULL rows
		/// are dropped and the list can be shorter than the row count; GetOrdinal fails before any
		/// row is read if the column is absent.
		/// </summary>
		public static List<Guid> ReadProcedureGuids(IDataReader rdr, string columnName) 
		{
			var ids = new List<Guid>();
			int ordinal = rdr.GetOrdinal(columnName);
			while (rdr.Read())
			{
				if (!rdr.IsDBNull(ordinal))
					ids.Add(rdr.GetGuid(ordinal));
			}
			return ids;
		}
		
		/// <summary>
		/// Returns one pair per row in reader order, putting Guid.Empty in place of a NULL column
		/// instead of skipping the row. For example, a row with a procedure id and a NULL manager
		/// id becomes (id, Guid.Empty), so the list length equals the row count.
		/// </summary>
		public static List<(Guid contegeProcedureId, Guid contegeManagerId)> ReadGuidTuples(IDataReader rdr, string contegeProcedureIdColumn, string contegeManagerIdColumn) 
		{
			var cortegeIdList = new List<(Guid contegeProcedureId, Guid contegeManagerId)>();
			int procedureIdOrdinal = rdr.GetOrdinal(contegeProcedureIdColumn);
			int managerIdOrdinal = rdr.GetOrdinal(contegeManagerIdColumn);

			while (rdr.Read())
			{
				var cortege = (Guid.Empty, Guid.Empty);
				if (!rdr.IsDBNull(procedureIdOrdinal))
					cortege.Item1 = rdr.GetGuid(procedureIdOrdinal);
				if (!rdr.IsDBNull(managerIdOrdinal))
					cortege.Item2 = rdr.GetGuid(managerIdOrdinal);

				cortegeIdList.Add(cortege);
			}

			return cortegeIdList;
		}

		/// <summary>
		/// Renders a Guid as an SQL literal, wrapped in braces when the configured connection type
		/// is "MA" and in single quotes otherwise, so it can be placed directly into an IN list.
		/// </summary>
		private static string GuidSqlString(Guid guid) => 
			DbConnectionUtils.GetConnectionTypeByConfig() == "MA" 
					? $"{{{guid}}}" 
					: $"'{guid}'";
		
		/// <summary>
		/// The D format writes the enum's underlying integer, so a member whose value is 3 becomes
		/// the literal '3'.
		/// </summary>
		private static string EnumSqlString(Enum e) => $"'{e:D}'";

		/// <summary>
		/// Produces the column name, IN, and the rendered literals joined by commas inside
		/// parentheses.
		/// </summary>
		private static string GetManagerProcIdInCondition(string manProcIdColumn, params Guid[] managerProcIds) =>
				$"{manProcIdColumn} IN ({string.Join(", ", managerProcIds.Select(GuidSqlString))})";

		/// <summary>
		/// Limits the column, procedure_id by default, to the debt restructuring, property
		/// realization and deceased debtor procedure types.
		/// </summary>
		private static string GetManagerProcIdInCondition(string manProcIdColumn = "procedure_id") => GetManagerProcIdInCondition(manProcIdColumn,
						DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring),
						DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization),
						DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor));

		private static string GetReportStatusInCondition(string statusColumn, params ReportStatus[] reportStatuses) =>
			 $"{statusColumn} IN ({string.Join(", ", reportStatuses.Select(status => EnumSqlString(status)))})";

		/// <summary>
		/// Accepts reports whose status is Ready, Approved or Sent, each written as its quoted
		/// integer value.
		/// </summary>
		private static string GetReportStatusCondition(string statusColumn) =>
			GetReportStatusInCondition(statusColumn, ReportStatus.Ready, ReportStatus.Approved, ReportStatus.Sent);

		/// <summary>
		/// Selects the Report row for the given period end for each open manager procedure of the
		/// three types, where the report's status is Ready, Approved or Sent and it is not yet
		/// flagged as added to a background task. Because the WHERE clause tests columns of R,
		/// procedures without such a report drop out despite the LEFT JOIN. MP.manproc_id is
		/// aliased to mp_manproc_id so it does not clash with the manproc_id that R.* brings.
		/// </summary>
		private static List<ProcedureReportRow> GetReportsForSendingReportsToCreditorsByEmailForDaysBefore(IDbConnection connection, DateTime periodEndDate, Guid managerId)
		{
			try
			{
				using (var command = connection.CreateCommand())
				{
					command.CommandText = @"
SELECT MP.manproc_id AS mp_manproc_id, MP.procedure_id, MP.deptor_id, MP.manager_id, R.* 
FROM ManagerProcedure AS MP 
LEFT JOIN (
SELECT * 
FROM Report 
WHERE period_end_date = @period_end_date
) AS R ON R.manproc_id = MP.manproc_id 
WHERE MP.closed = false AND R.is_added_in_background_task = false AND 
" + GetManagerProcIdInCondition("procedure_id") + @" AND " + GetReportStatusCondition("status") + @" " +
(managerId == Guid.Empty ? string.Empty : "AND manager_id=@manager_id") + @"
";
					// period_end_date is compared by equality, so only reports whose end date
					// equals the quarter end passed in are joined.
					command.AddParameterWithValue("@period_end_date", periodEndDate, DbType.DateTime);

					// The parameter is added only when the SQL above contains the manager_id
					// clause, keeping text and parameters in step.
					if (managerId != Guid.Empty)
						command.AddParameterWithValue("@manager_id", managerId, DbType.Guid);

					using (IDataReader rdr = command.ExecuteReader())
					{
						// All rows are read into a list before the reader and command are
						// disposed.
						return ProcedureReportRow.ReadAll(rdr);
					}
				}
			}
			catch (Exception e)
			{
				// Failures are logged and rethrown as BOException with the original as inner
				// exception, which CreateEmailReportTask's catch then reports through failed.
				const string message = "Ошибка при получении идентификаторов процедуры";
				_log.Error(message, e);
				throw new BOException(message, e);
			}
		}

		/// <summary>
		/// Sets the flag on a single report_id. When a transaction is passed, the command is
		/// enlisted so the flag is committed or discarded with the task insert; errors are logged
		/// and rethrown as BOException.
		/// </summary>
		private static void SetBackgroundTaskStatusToReport(IDbConnection conn, int reportId, IDbTransaction trans = null)
		{
			try
			{
				using (IDbCommand cmd = conn.CreateCommand())
				{
					if (trans != null)
						cmd.Transaction = trans;

					cmd.CommandText = @"UPDATE Report SET is_added_in_background_task = TRUE WHERE report_id = @report_id";
					cmd.AddParameterWithValue("@report_id", reportId, DbType.Int32);
					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception e)
			{
				const string message = "Ошибка при создании отчета";
				_log.Error(message, e);
				throw new BOException(message, e);
			}
		}

		/// <summary>
		/// Holds one row of the joined query: the procedure-side ids plus a Report filled from the
		/// R.* columns. ReportInfo starts as a new Report so ReadRow can assign its properties
		/// directly.
		/// </summary>
		private class ProcedureReportRow
		{
			public Guid ManProcId { get; set; }

			public Guid ProcedureId { get; set; }

			public Guid DebtorId { get; set; }

			public Guid ManagerId { get; set; }

			public Report ReportInfo { get; set; } = new Report();

			/// <summary>
			/// Reads until the reader is exhausted, producing one ProcedureReportRow per result
			/// row; an empty result gives an empty list.
			/// </summary>
			public static List<ProcedureReportRow> ReadAll(IDataReader rdr)
			{
				var rows = new List<ProcedureReportRow>();
				while (rdr.Read())
					rows.Add(ReadRow(rdr));
				return rows;
			}

			/// <summary>
			/// Matches columns by name rather than position, so the order of R.* does not matter.
			/// NULL columns are skipped and leave the property at its default, and names with no
			/// case are ignored. mp_manproc_id and manager_id are copied to both the row and
			/// ReportInfo.
			/// </summary>
			public static ProcedureReportRow ReadRow(IDataReader rdr)
			{
				var row = new ProcedureReportRow();
				for (int i = 0; i < rdr.FieldCount; i++)
				{
					if (rdr.IsDBNull(i))
						continue;

					switch (rdr.GetName(i))
					{
						case "mp_manproc_id":
							row.ManProcId = rdr.GetGuid(i);
							row.ReportInfo.ManProcId = row.ManProcId;
							break;
						case "procedure_id":
							row.ProcedureId = rdr.GetGuid(i);
							break;
						case "deptor_id":
							row.DebtorId = rdr.GetGuid(i);
							break;
						case "manager_id":
							row.ManagerId = rdr.GetGuid(i);
							row.ReportInfo.ManagerId = row.ManagerId;
							break;
						case "report_id":
							row.ReportInfo.ReportId = rdr.GetInt32(i);
							break;
						case "period_start_date":
							row.ReportInfo.PeriodStartDate = rdr.GetDateTime(i);
							break;
						case "period_end_date":
							row.ReportInfo.PeriodEndDate = rdr.GetDateTime(i);
							break;
						case "stored_date":
							row.ReportInfo.StoredDate = rdr.GetDateTime(i);
							break;
						case "ready_date":
							row.ReportInfo.ReadyDate = rdr.GetDateTime(i);
							break;
						case "approve_date":
							row.ReportInfo.ApproveDate = rdr.GetDateTime(i);
							break;
						case "sent_date":
							row.ReportInfo.SentDate = rdr.GetDateTime(i);
							break;
						case "file_name":
							row.ReportInfo.FileName = rdr.GetString(i);
							break;
						case "attachments":
							row.ReportInfo.AttachmentsJson = rdr.GetString(i);
							break;
						case "report_date":
							row.ReportInfo.ReportDate = rdr.GetDateTime(i);
							break;
						case "has_manager_sign":
							row.ReportInfo.HasManagerSign = rdr.GetBoolean(i);
							break;
						case "creditor_sent_date":
							row.ReportInfo.CreditorSentDate = rdr.GetDateTime(i);
							break;
						case "is_added_in_background_task":
							row.ReportInfo.IsAddedInBackgroundTask = rdr.GetBoolean(i);
							break;
					}
				}

				// IsTooEarly is computed only when a period end date was read; otherwise it keeps
				// its default.
				if (row.ReportInfo.PeriodEndDate.HasValue)
					row.ReportInfo.IsTooEarly = QuarterHelper.IsDeadline(row.ReportInfo.PeriodEndDate.Value);

				return row;
			}
		}
	}
}
