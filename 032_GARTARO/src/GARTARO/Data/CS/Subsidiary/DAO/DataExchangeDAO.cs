/*
 * Keeps one row per procedure in the DataExchange table, holding the task id, the hash and the
 * load date of the last control-person data collection. Each public update runs an UPDATE keyed by
 * manproc_id. When that UPDATE changes no row, it falls back to the matching private INSERT
 * overload, so callers need not know whether the row exists yet. The task id is written as text
 * and parsed back into an unsigned integer on read. All commands share the connection given to the
 * constructor, which this class never opens or closes, and every failure is rethrown as a
 * DAOException that wraps the original exception.
 */
using System;
using System.Data;
using GARTARO.Data.CS.Subsidiary.Models;

namespace GARTARO.Data.CS.Subsidiary.DAO
{
	/// <summary>
	/// Класс доступа к настройкам обмена данными.
	/// </summary>
	public class DataExchangeDAO
	{
		/// <summary>
		/// Shared by every command built here; its state is left entirely to the caller.
		/// </summary>
		private readonly IDbConnection _dbConnection;

		public DataExchangeDAO(IDbConnection conn)
		{
			_dbConnection = conn;
		}

		/// <summary>
		/// Получение сохранённых данных о сборы информации по КДЛ на пробили
		/// </summary>
		public ControlPersonTaskDataDB GetMimelioControlPersonSavedTaskData(Guid manprocId)
		{
			// Returned with all fields unset when no row matches;
			// MimelioControlPersonBO.GetMimelioControlPersonSavedTaskData turns that all-empty
			// result into null.
			var taskData = new ControlPersonTaskDataDB();
			var sql = new System.Text.StringBuilder();
			sql.Append("SELECT control_person_task_id, control_person_data_hash, control_person_load_date FROM DataExchange ");
			sql.Append("WHERE manproc_id = @manproc_id");
			
			try
			{
				using (IDbCommand command = _dbConnection.CreateCommand())
				{
					command.CommandText = sql.ToString();
					Common.CreateParam(command, "@manproc_id", manprocId);
					using (IDataReader dataReader = command.ExecuteReader())
					{
						// If several rows match the procedure, each pass overwrites the fields, so
						// the last row read wins.
						while (dataReader.Read())
						{
							// Empty defaults keep a NULL column from setting TaskId and make a
							// NULL hash read back as an empty string.
							string taskId = string.Empty;
							string hash = string.Empty;
							DateTime? dateTime = null;
							if (!dataReader.IsDBNull(0)) taskId = dataReader.GetString(0);
							if (!dataReader.IsDBNull(1)) hash = dataReader.GetString(1);
							if (!dataReader.IsDBNull(2)) dateTime = dataReader.GetDateTime(2);
							uint taskIdResult;
							// The column holds text, so a value that is not a valid unsigned
							// number leaves TaskId null. For example, "-5" fails to parse, while
							// the hash and date are still filled in.
							if (uint.TryParse(taskId, out taskIdResult))
								taskData.TaskId = taskIdResult;

							taskData.InnOgrnHash = hash;
							taskData.LoadDate = dateTime;
						}
					}
				}

				return taskData;
			}
			catch (Exception ex)
			{
				// Reader or parse failures surface as DAOException with the cause kept as the
				// inner exception.
				throw new DAOException("Произошла ошибка при получении идентификатора последнего сбора данных о КДЛ на пробили", ex);
			}
		}
		
		/// <summary>
		/// Обновление данных о времени и хеш-коде последнего обновления данных о КДЛ на пробили
		/// </summary>
		/// <param name="taskId">Идентификатор задачи</param>
		/// <param name="hash">Хэш-код данных о ИНН и ОГРН должника</param>
		/// <param name="manprocId">Идентификатор процедуры</param>
		public void UpdateMimelioControlPersonInformation(uint taskId, string hash, Guid manprocId)
		{
			var sql = new System.Text.StringBuilder();
			sql.Append("UPDATE DataExchange ");
			sql.Append("SET control_person_task_id = @control_person_task_id, ");
			sql.Append("control_person_data_hash = @control_person_data_hash ");
			sql.Append("WHERE manproc_id = @manproc_id");
			
			try
			{
				// ExecuteNonQuery returns the number of affected rows; zero means this procedure
				// has no DataExchange row yet.
				int cntUpdated = 0;
				using (IDbCommand command = _dbConnection.CreateCommand())
				{
					command.CommandText = sql.ToString();
					// Stored as text to match the GetString read, e.g. 42u is written as "42".
					Common.CreateParam(command, "@control_person_task_id", taskId.ToString());
					Common.CreateParam(command, "@control_person_data_hash", hash);
					Common.CreateParam(command, "@manproc_id", manprocId);
					cntUpdated = command.ExecuteNonQuery();
				}

				// Upsert fallback: on the first save for a new procedure, the UPDATE touches 0
				// rows and the INSERT creates the row with task id and hash only. A DAOException
				// thrown by the insert is caught below and wrapped a second time.
				if (cntUpdated == 0)
					AddTaskIdAndHashToDataExchange(taskId, hash, manprocId);
			}
			catch (Exception ex)
			{
				throw new DAOException("Произошла ошибка при сохранении данных о последнем сборе данных КДЛ на пробили", ex);
			}
		}
		
		/// <summary>
		/// Обновление данных о времени и хеш-коде последнего обновления данных о КДЛ на пробили, а также обновление текущего времени и дату загрузки
		/// </summary>
		/// <param name="taskId">Идентификатор задачи</param>
		/// <param name="hash">Хэш-код данных о ИНН и ОГРН должника</param>
		/// <param name="manprocId">Идентификатор процедуры</param>
		/// <param name="loadDate">Текущее время</param>
		public void UpdateMimelioControlPersonInformation(uint taskId, string hash, Guid manprocId, DateTime loadDate)
		{
			var sql = new System.Text.StringBuilder();
			sql.Append("UPDATE DataExchange ");
			sql.Append("SET control_person_task_id = @control_person_task_id, ");
			sql.Append("control_person_data_hash = @control_person_data_hash, ");
			sql.Append("control_person_load_date = @control_person_load_date ");
			sql.Append("WHERE manproc_id = @manproc_id");
			
			try
			{
				int cntUpdated = 0;
				
				using (IDbCommand command = _dbConnection.CreateCommand())
				{
					command.CommandText = sql.ToString();
					// Same text form of the task id as in the overload without a date.
					Common.CreateParam(command, "@control_person_task_id", taskId.ToString());
					Common.CreateParam(command, "@control_person_data_hash", hash);
					// The date parameter is typed explicitly as DbType.DateTime, unlike the other
					// parameters.
					Common.CreateParam(command, "@control_person_load_date", DbType.DateTime, loadDate);
					Common.CreateParam(command, "@manproc_id", manprocId);
					cntUpdated = command.ExecuteNonQuery();
				}

				// Falls back to inserting all four columns when no row exists for the procedure.
				if (cntUpdated == 0)
					AddTaskIdAndHashToDataExchange(taskId, hash, manprocId, loadDate);
			}
			catch (Exception ex)
			{
				throw new DAOException("Произошла ошибка при сохранении данных о последнем сборе данных КДЛ на пробили", ex);
			}
		}
		
		/// <summary>
		/// Обновление текущего времени и даты загрузки при ошибке ответа пробили
		/// </summary>
		public void UpdateMimelioControlPersonLoadDateIfFail(string hash, Guid manprocId, DateTime loadDate)
		{
			// Leaves control_person_task_id untouched, so an earlier task id survives a failed
			// reply. A row created through this path has no task id, and a later read returns
			// TaskId as null.
			var sql = new System.Text.StringBuilder();
			sql.Append("UPDATE DataExchange ");
			sql.Append("SET control_person_data_hash = @control_person_data_hash, ");
			sql.Append("control_person_load_date = @control_person_load_date ");
			sql.Append("WHERE manproc_id = @manproc_id");
			
			try
			{
				int cntUpdated = 0;
				
				using (IDbCommand command = _dbConnection.CreateCommand())
				{
					command.CommandText = sql.ToString();
					Common.CreateParam(command, "@control_person_data_hash", hash);
					Common.CreateParam(command, "@control_person_load_date", DbType.DateTime, loadDate);
					Common.CreateParam(command, "@manproc_id", manprocId);
					cntUpdated = command.ExecuteNonQuery();
				}

				// Uses the overload without a task id, so the new row carries only the procedure,
				// hash and load date.
				if (cntUpdated == 0)
					AddTaskIdAndHashToDataExchange(hash, manprocId, loadDate);
			}
			catch (Exception ex)
			{
				throw new DAOException("Произошла ошибка при сохранении времени загрузки о последнем сборе данных КДЛ на пробили", ex);
			}
		}
		
		/// <summary>
		/// Запись данных построки в таблицу обмена данных
		/// </summary>
		/// <param name="taskId">Идентификатор задачи</param>
		/// <param name="suranceContractDate">Хэш-код данных о ИНН и ОГРН</param>
		/// <param name="manprocId">Идентификатор процедуры</param>
		private void AddTaskIdAndHashToDataExchange(uint taskId, string suranceContractDate, Guid manprocId)
		{
			// Reached only from the update methods, and only after their UPDATE affected no row.
			// This method does no existence check of its own.
			var sql = new System.Text.StringBuilder();
			sql.Append("INSERT INTO DataExchange ");
			sql.Append("(manproc_id, control_person_task_id, control_person_data_hash) ");
			sql.Append("VALUES (@manproc_id, @control_person_task_id, @control_person_data_hash)");
			
			try
			{
				using (IDbCommand command = _dbConnection.CreateCommand())
				{
					command.CommandText = sql.ToString();
					Common.CreateParam(command, "@manproc_id", manprocId);
					Common.CreateParam(command, "@control_person_task_id", taskId.ToString());
					// Here suranceContractDate carries the hash value passed in by the callers.
					Common.CreateParam(command, "@control_person_data_hash", suranceContractDate);
					command.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new DAOException("Произошла ошибка при добавлении настроек обмена данных по процедуре.", ex);
			}
		}
		
		/// <summary>
		/// Запись данных построки в таблицу обмена данных со временем
		/// </summary>
		/// <param name="taskId">Идентификатор задачи</param>
		/// <param name="suranceContractDate">Хэш-код данных о ИНН и ОГРН</param>
		/// <param name="manprocId">Идентификатор процедуры</param>
		/// <param name="loadDate">Текущее время</param>
		private void AddTaskIdAndHashToDataExchange(uint taskId, string suranceContractDate, Guid manprocId, DateTime loadDate)
		{
			// Four-column insert used by the update overload that carries a load date.
			var sql = new System.Text.StringBuilder();
			sql.Append("INSERT INTO DataExchange ");
			sql.Append("(manproc_id, control_person_task_id, control_person_data_hash, control_person_load_date) ");
			sql.Append("VALUES (@manproc_id, @control_person_task_id, @control_person_data_hash, @control_person_load_date)");
			
			try
			{
				using (IDbCommand command = _dbConnection.CreateCommand())
				{
					command.CommandText = sql.ToString();
					Common.CreateParam(command, "@manproc_id", manprocId);
					Common.CreateParam(command, "@control_person_task_id", taskId.ToString());
					Common.CreateParam(command, "@control_person_data_hash", suranceContractDate);
					Common.CreateParam(command, "@control_person_load_date", DbType.DateTime, loadDate);
					command.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new DAOException("Произошла ошибка при добавлении настроек обмена данных по процедуре.", ex);
			}
		}
		
		/// <summary>
		/// Запись данных построки в таблицу обмена данных со временем
		/// </summary>
		/// <param name="suranceContractDate">Хэш-код данных о ИНН и ОГРН</param>
		/// <param name="manprocId">Идентификатор процедуры</param>
		/// <param name="loadDate">Текущее время</param>
		private void AddTaskIdAndHashToDataExchange(string suranceContractDate, Guid manprocId, DateTime loadDate)
		{
			// Insert without a task id, used when only the hash and load date are known.
			var sql = new System.Text.StringBuilder();
			sql.Append("INSERT INTO DataExchange ");
			sql.Append("(manproc_id, control_person_data_hash, control_person_load_date) ");
			sql.Append("VALUES (@manproc_id, @control_person_data_hash, @control_person_load_date)");
			
			try
			{
				using (IDbCommand command = _dbConnection.CreateCommand())
				{
					command.CommandText = sql.ToString();
					Common.CreateParam(command, "@manproc_id", manprocId);
					Common.CreateParam(command, "@control_person_data_hash", suranceContractDate);
					Common.CreateParam(command, "@control_person_load_date", DbType.DateTime, loadDate);
					command.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new DAOException("Произошла ошибка при добавлении настроек обмена данных по процедуре с данными о времени загрузки КДЛ.", ex);
			}
		}
		
		/// <summary>
		/// Удаление информации о сохраненной информации по заявке на пробили
		/// </summary>
		public void DeleteMimelioTaskData(Guid manprocId)
		{
			// Clears the three columns but keeps the row itself. Later saves therefore take the
			// UPDATE path again, and a read returns an all-empty result that the business layer
			// reports as null.
			var sql = new System.Text.StringBuilder();
			sql.Append("UPDATE DataExchange ");
			sql.Append("SET control_person_task_id = NULL, ");
			sql.Append("control_person_data_hash = NULL, ");
			sql.Append("control_person_load_date = NULL ");
			sql.Append("WHERE manproc_id = @manproc_id");
			
			try
			{
				using (IDbCommand command = _dbConnection.CreateCommand())
				{
					command.CommandText = sql.ToString();
					Common.CreateParam(command, "@manproc_id", manprocId);
					// When the procedure has no row, nothing is affected and no error is raised.
					command.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new DAOException("Произошла ошибка при удалении сохранённых данных о сборе данных КДЛ", ex);
			}
		}
	}
}
