/*
 * Creates a background task that saves managers' quarterly reports to Word, starting from the
 * configured number of days before the quarter ends. CreateWordReportTask checks the date and
 * loads the user and their manager. It lists open procedures of three types through GetProcedures
 * and drops those that already have any report row for the quarter end. For each remaining
 * procedure it builds a Report with status BackgroundProcessing, then inserts those reports and
 * the task row in one transaction. Outcome messages go to fail; exceptions are logged and passed
 * to failed.
 */
using GARTARO.BackgroundTasks.Controllers;
using GARTARO.BackgroundTasks.DAO;
using GARTARO.DBHelpers;
using log4net;
using OBVEVO.Data;
using OBVEVO.DataExchange;
using OBVEVO.SharpUtils;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using OBVEVO.Domain.MassReport;

namespace MeetingEstimates
{
	internal class WordReportTaskScheduler
	{
		private static readonly ILog _log = LogManager.GetLogger(typeof(WordReportTaskScheduler));

		/// <summary>
		/// Returns silently when SaveReportInWordForDaysBefore is unset. Each skip message and the
		/// success notice go to fail, and failed receives only the message for a caught exception.
		/// </summary>
		public static void CreateWordReportTask(
            DataTransferSettings settings,
			Action start,
			Action<string> fail,
			Action<string> failed
		)
		{
			// Stays null until BeginTransaction, so failures before the writes skip the rollback.
			IDbTransaction trans = null;
			try
			{
				if (!settings.BackgroundTasksSettings.SaveReportInWordForDaysBefore.HasValue)
					return;

				#region Проверка условий для формирования

				// Same threshold rule as for the email task: with a quarter ending 30 June and a
				// setting of 5 days, a run before 25 June stops here.
				var currQuarter = QuarterHelper.GetQuarterByDate(DateTime.Now);
				if (DateTime.Now < currQuarter.EndDate.AddDays(-settings.BackgroundTasksSettings.SaveReportInWordForDaysBefore.Value))
				{
					const string message = "Дата формирования задачи ещё не наступила";
					fail(message);
					return;
				}
				#endregion

				using (IDbConnection conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
				{
					#region Подготовка к формированию

					// данные о пользователе
					var userDS = OBVEVO.Data.BO.UserBO.GetById(settings.UserId, conn);
					// An unknown user yields an empty table and ends the run. Otherwise the first
					// row supplies user_id and the optional manager_id; a missing manager_id gives
					// Guid.Empty, which lets GetProcedures return procedures of every manager.
					if (userDS.User.Count == 0)
					{
						const string message = "Не удалось определить пользователя";
						fail(message);
						return;
					}
					var userRow = userDS.User.First();

					// данные об арбитражном управляющем
					Guid managerId = userRow.Ismanager_idNull() ? Guid.Empty : userRow.manager_id;

					// данные процедуры для которых нужно сформировать отчет
					var procedures = GetProcedures(conn, managerId);
					// When there is no open procedure of the three types, for this manager if one
					// is set, the run ends here.
					if (procedures.Count == 0)
					{
						const string message = "Не удалось определить процедуры для обработки";
						fail(message);
						return;
					}

					#region Заполнение списка процедур, для которых уже есть записи в массовом выоплнении

					// Список процедур с записями в массовой генерации за текущий квартал
					HashSet<Guid> proceduresWithDataInMassGeneration = new HashSet<Guid>(GetProcedureIdsWithReportsForSpecificPeriod(conn, currQuarter.EndDate));

					// Если в массовой генерации уже имеются записи за текущий квартал,
					// то такие процедуры формировать повторно не будем
					if(proceduresWithDataInMassGeneration.Count > 0)
						procedures.RemoveAll(cortege => proceduresWithDataInMassGeneration.Contains(cortege.procedureId));

					// The tuple's procedureId holds manproc_id, which is matched against the
					// manproc_id of existing reports for the quarter end. Example: of 5
					// procedures, 2 with a report already leave 3; if all 5 have one, the list is
					// empty and the run ends with this message.
					if(procedures.Count == 0)
					{
						const string message = "Не удалось обнаружить отчеты АУ со статусами \"Не готов\" и \"Готовить рано\"";
						fail(message);
						return;
					}

					#endregion

					#endregion

					// формируем объект отчетов для массового формирования
					var massReportAction = GetMassReportAction(procedures, currQuarter);

					// создаём задачу
					var backgroundTask = BackgroundTasksController.NewInfoForGenerationReportAU(userRow.user_id, 
                                        BackgroundTasksController.ConvertTo(massReportAction, ReportStatus.CreditorSent));

					// The transaction begins after the task object is built, so it spans only the
					// report inserts and the task insert; an exception in any of them skips
					// Commit.
					trans = conn.BeginTransaction();

					// создаём записи об отчетах с заранее заданными статусами
					foreach (var report in massReportAction.ReportList)
					{
						// Each insert runs in the transaction. The new rows make
						// GetProcedureIdsWithReportsForSpecificPeriod return these procedures, so
						// a later run for the same quarter filters them out.
						CreateReportForWordMassForDaysBefore(conn, report, userRow.user_id, trans);
					}
					// добавляем задачу в базу
					BackgroundTasksDAO.DoInsert(conn, backgroundTask, trans);

					trans.Commit();
					// Clearing the reference after Commit keeps the catch block from calling
					// Rollback on a committed transaction if the fail callback below throws.
					trans = null;

					const string successMessage = "Успешно создали задачу на сохранение отчета АУ в Word";

					// The success notice is sent through fail, like the skip messages.
					fail(successMessage);
				}
			}
			catch (Exception e)
			{
				if (trans != null)
				{
					try
					{
						trans.Rollback();
					}
					catch (Exception rollbackException)
					{
						// A failed rollback is only logged, and the original error is still
						// reported through failed.
						_log.Error("Не удалось откатить транзакцию", rollbackException);
					}
				}

				const string commonMessage = "Произошла ошибка при создании задачи на сохранение отчета АУ в Word";
				failed(commonMessage);
				_log.Error(commonMessage, e);
			}
		}
		
		/// <summary>
		/// Формирует данные для массового формирования отчетов во word
		/// </summary>
		/// <param name="procedures">Список кортежей, где первое значение - процедура, второе - АУ-шка</param>
		/// <param name="quarter">данные текущего квартала</param>
		private static MassReportAction GetMassReportAction(List<(Guid procedureId, Guid managerId)> procedures, Quarter quarter)
		{
			// Builds one Report per tuple in list order. The action's ReportAction is None, while
			// the caller converts it with ReportStatus.CreditorSent.
			List<Report> reports = new List<Report>();

			foreach (var proccManPair in procedures)
			{
				// The first tuple value was read from the manproc_id column, so it becomes the
				// report's ManProcId.
				var (procedureId, managerId) = proccManPair;
				var report = GetReportForWordMassForDaysBefore(procedureId, managerId, quarter);
				reports.Add(report);
			}

			MassReportAction massReportAction = new MassReportAction
			{
				ReportList = reports,
				IsMassAction = true,
				ReportAction = ReportStatus.None
			};

			return massReportAction;
		}

		/// <summary>
		/// Возвращает заполненный отчет со статусом ReportStatus.BackgroundProcessing для выполннения массовых операций за определенное количество дней до окончания квартала
		/// </summary>
		private static Report GetReportForWordMassForDaysBefore(Guid procedureId, Guid managerId, Quarter quarter)
		{
			// Only identity, period and status are set. Every other date stays null, which
			// CreateReportForWordMassForDaysBefore writes as NULL, or as the current time for
			// stored_date.
			return new Report
			{
				ManProcId = procedureId,
				ManagerId = managerId,
				PeriodStartDate = quarter.StartDate,
				PeriodEndDate = quarter.EndDate,
				Status = ReportStatus.BackgroundProcessing
			};
		}

		/// <summary>
		/// Returns the non-NULL Guids of one column until the reader is exhausted. NULL rows are
		/// dropped and duplicates are kept, so the caller's HashSet removes repeats.
		/// </summary>
		public static List<Guid> ReadGuids(IDataReader rdr, string columnName) 
        {
            var ids = new List<Guid>();
            int ordinal = rdr.GetOrdinal(columnName);
            while (rdr.Read())
            {
                if(!rdr.IsDBNull(ordinal))
                    ids.Add(rdr.GetGuid(ordinal));
            }
            return ids;
        }
        
        /// <summary>
        /// Returns one pair per row, with Guid.Empty for a NULL column, so the list length equals
        /// the row count; a procedure without a manager becomes (id, Guid.Empty).
        /// </summary>
        public static List<(Guid contegeProcedureId, Guid contegeManagerId)> ReadGuidPairs(IDataReader rdr, string contegeProcedureIdColumn, string contegeManagerIdColumn) 
        {
            var cortegeIdList = new List<(Guid contegeProcedureId, Guid contegeManagerId)>();
            int procedureIdOrdinal = rdr.GetOrdinal(contegeProcedureIdColumn);
            int managerIdOrdinal = rdr.GetOrdinal(contegeManagerIdColumn);

            while (rdr.Read())
            {
                var cortege = (Guid.Empty, Guid.Empty);
		        if(!rdr.IsDBNull(procedureIdOrdinal))
                    cortege.Item1 = rdr.GetGuid(procedureIdOrdinal);
                if(!rdr.IsDBNull(managerIdOrdinal))
                    cortege.Item2 = rdr.GetGuid(managerIdOrdinal);

                cortegeIdList.Add(cortege);
            }

            return cortegeIdList;
        }

        /// <summary>
        /// Uses braces when the configured connection type is "MA" and single quotes otherwise, so
        /// the Guid can be placed directly in the IN list.
        /// </summary>
        private static string GuidSqlString(Guid guid) => 
            DbConnectionUtils.GetConnectionTypeByConfig() == "MA" 
                    ? "{" + guid + "}" 
                    : "'" + guid + "'";

        /// <summary>
        /// Concatenates the column name, IN, and the comma-joined literals in parentheses.
        /// </summary>
        private static string GetManagerProcIdInCondition(string manProcIdColumn, params Guid[] managerProcIds) =>
            manProcIdColumn + " IN (" +
            string.Join(
                ", ",
                managerProcIds.Select(GuidSqlString)) +
            ")";

        /// <summary>
        /// Fixes the column to procedure_id and the list to the debt restructuring, property
        /// realization and deceased debtor types.
        /// </summary>
        private static string GetManagerProcIdInCondition() => GetManagerProcIdInCondition("procedure_id",
                                                              DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring),
                                                              DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization),
                                                              DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor));
        
        /// <summary>
        /// Lists manproc_id and manager_id of every open procedure of the three types, limited to
        /// one manager unless managerId is Guid.Empty. The parameter is added only when its clause
        /// is present in the SQL.
        /// </summary>
        private static List<(Guid procedureId, Guid managerId)> GetProcedures(IDbConnection connection, Guid managerId)
		{
			try
			{
				using (IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = @"
SELECT manproc_id, manager_id
FROM ManagerProcedure
WHERE closed = false AND " + GetManagerProcIdInCondition() + @" " +
                                    (managerId == Guid.Empty
										? String.Empty
										: "AND manager_id=@manager_id") +
						@"
";
					if(managerId != Guid.Empty)
						command.AddParameterWithValue("@manager_id", managerId, DbType.Guid);
					using (IDataReader rdr = command.ExecuteReader())
					{
						// The reader is consumed into a list before it is disposed.
						return ReadGuidPairs(rdr, "manproc_id", "manager_id");
					}
				}
			}
			catch (Exception e)
			{
				const string message = "Ошибка при получении идентификаторов процедуры";
				_log.Error(message, e);
				throw new BOException(message, e);
			}
		}

        /// <summary>
        /// Returns the manproc_id of every report row with the given period end, whatever its
        /// status or manager.
        /// </summary>
        private static IEnumerable<Guid> GetProcedureIdsWithReportsForSpecificPeriod(IDbConnection connection, DateTime period_end_date)
		{
			try
			{
				using (IDbCommand command = connection.CreateCommand())
				{
					command.CommandText = @"SELECT manproc_id FROM report WHERE period_end_date = @period_end";

					command.AddParameterWithValue("@period_end", period_end_date, DbType.DateTime);

					using (IDataReader rdr = command.ExecuteReader())
					{
						// ReadGuids builds a List, so the returned sequence stays usable after the
						// reader is disposed.
						return ReadGuids(rdr, "manproc_id");
					}
				}
			}
			catch (Exception e)
			{
				const string message = "Произошла ошибки при получении процедур с записями в массовой генерации";
				_log.Error(message, e);
				throw new BOException(message, e);
			}
		}

        /// <summary>
        /// Inserts one Report row, enlisted in the transaction when one is passed; errors are
        /// logged and rethrown as BOException.
        /// </summary>
        private static void CreateReportForWordMassForDaysBefore(IDbConnection connection, Report report, Guid userId, IDbTransaction trans = null)
		{
			const string INSERT_REPORT = @"
INSERT INTO 
Report (
manproc_id, user_id, period_start_date, period_end_date, status, 
stored_date, ready_date, approve_date, sent_date, creditor_sent_date, 
file_name, has_manager_sign, attachments, report_date
) VALUES (
@manproc_id, @user_id, @period_start_date, @period_end_date, @status, 
@stored_date, @ready_date, @approve_date, @sent_date, @creditor_sent_date, 
@file_name, @has_manager_sign, @attachments, @report_date
)";
			try
			{
				using (IDbCommand command = connection.CreateCommand())
				{
					if(trans != null)
					{
						command.Transaction = trans;
					}

					command.CommandText = INSERT_REPORT;
					// The status is stored as its integer value.
					int status = (int)report.Status;

                    command.AddParameterWithValue("@manproc_id", report.ManProcId, DbType.Guid);
                    command.AddParameterWithValue("@user_id", userId, DbType.Guid);
                    command.AddParameterWithValue("@period_start_date", report.PeriodStartDate, DbType.DateTime);
                    command.AddParameterWithValue("@period_end_date", report.PeriodEndDate, DbType.DateTime);
                    command.AddParameterWithValue("@status", status, DbType.Int32);
                    // A missing stored date is replaced by the current time, while the other
                    // missing dates are written as NULL.
                    command.AddParameterWithValue("@stored_date", report.StoredDate.HasValue ? (object)report.StoredDate : DateTime.Now, DbType.DateTime);
                    command.AddParameterWithValue("@ready_date", report.ReadyDate.HasValue ? (object)report.ReadyDate : DBNull.Value, DbType.DateTime);
                    command.AddParameterWithValue("@approve_date", report.ApproveDate.HasValue ? (object)report.ApproveDate : DBNull.Value, DbType.DateTime);
                    command.AddParameterWithValue("@sent_date", report.SentDate.HasValue ? (object)report.SentDate : DBNull.Value, DbType.DateTime);
                    command.AddParameterWithValue("@creditor_sent_date", report.CreditorSentDate.HasValue ? (object)report.CreditorSentDate : DBNull.Value, DbType.DateTime);
                    // A null file name or attachments value is written as an empty string rather
                    // than NULL.
                    command.AddParameterWithValue("@file_name", report.FileName ?? String.Empty, DbType.String);
                    command.AddParameterWithValue("@has_manager_sign", report.HasManagerSign, DbType.Boolean);
                    command.AddParameterWithValue("@attachments", report.AttachmentsJson ?? String.Empty, DbType.String);
                    command.AddParameterWithValue("@report_date", report.ReportDate.HasValue ? (object)report.ReportDate : DBNull.Value, DbType.DateTime);

                    command.ExecuteNonQuery();
				}
			}
			catch (Exception e)
			{
				const string message = "Ошибка при создании отчета";
				_log.Error(message, e);
				throw new BOException(message, e);
			}
		}
	}
}
