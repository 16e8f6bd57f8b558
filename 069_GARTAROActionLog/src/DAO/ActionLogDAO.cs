/*
 * Writes user action records into the Logs table and reads the earliest logged date, picking SQL
 * written for MS Access or for PostgreSQL through IsMSAccess. Create binds each model field to a
 * named parameter. It runs inside the caller's transaction, or else inside its own ReadCommitted
 * transaction, which it commits or rolls back itself. Both date lookups start from the moment
 * seven days before now and return that when nothing earlier is found. The connection comes from
 * the caller and is never opened or closed here.
 */
using log4net;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.ActionLog.Models;
using GARTARO.DBHelpers;

namespace GARTARO.ActionLog.DAO
{
    /// <summary>
    /// Журнал действий пользователя
    /// </summary>
    public class ActionLogDAO
    {
        /// <summary>
        /// Текст команды на создание записи в журнале действий пользователя
        /// </summary>
        public const string CREATE_COMMAND_TEXT =
            "INSERT INTO Logs (" +
            "logs_id, date_change, act_event, author, manproc_id, description, name_section, id_record, name_table, file_path)" +
            " VALUES (@logs_id, @date_change, @act_event, @author, @manproc_id, @description, @name_section, @id_record, @name_table, @file_path)";

        /// <summary>
        /// Текст команды достать минимальную дату журнала действий из MS Аccess
        /// </summary>
        public const string GET_FIRST_LOG_MA = "SELECT TOP 1 date_change FROM Logs ORDER BY date_change ASC";

        /// <summary>
        /// Текст команды достать минимальную дату журнала действий из PostgresSQL
        /// </summary>
        public const string GET_FIRST_LOG_PG = "SELECT date_change FROM Logs ORDER BY date_change ASC LIMIT 1";

        /// <summary>
        /// Shared by all instances; Create uses it to log a failure before rethrowing it.
        /// </summary>
        private static readonly ILog _logger = LogManager.GetLogger(typeof(ActionLogDAO));
        /// <summary>
        /// Every command and every transaction that Create begins itself comes from this
        /// connection.
        /// </summary>
        private readonly IDbConnection _dbConnection;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="dbConnection">Подключение к базе данных</param>
        public ActionLogDAO(IDbConnection dbConnection)
        {
            _dbConnection = dbConnection;
        }

        /// <summary>
        /// Метод создает записи в журнале действий пользователя (таблица Logs)
        /// </summary>
        /// <param name="dbModel">Модель записи</param>
        /// <param name="tr">Транзакция</param>
        /// <returns>TRUE/FALSE</returns>
        public bool Create(ActionLogDBModel dbModel, IDbTransaction tr = null)
        {
            using (var cmd = _dbConnection.CreateCommand())
            {
                try
                {
                    // With no transaction given, the method owns one: it begins, commits and, on
                    // failure, rolls it back. A transaction passed in is left for the caller to
                    // commit or roll back, so several writes can succeed or fail together.
                    if (tr == null)
                    {
                        cmd.Transaction = _dbConnection.BeginTransaction(IsolationLevel.ReadCommitted);
                    }
                    else
                    {
                        cmd.Transaction = tr;
                    }

                    cmd.CommandText = CREATE_COMMAND_TEXT;
                    // Parameters are added in the same order as the VALUES list, so binding stays
                    // correct for providers that match parameters by position rather than by name.
                    cmd.AddParameterWithValue("@logs_id", DbType.Guid, dbModel.LogId);
                    cmd.AddParameterWithValue("@date_change", DbType.DateTime, dbModel.ChangeDate);
                    cmd.AddParameterWithValue("@act_event", DbType.String, dbModel.ActionEvent);
                    cmd.AddParameterWithValue("@author", DbType.Guid, dbModel.AuthorId);
                    cmd.AddParameterWithValue("@manproc_id", DbType.Guid, dbModel.ManProcId);
                    cmd.AddParameterWithValue("@description", DbType.String, dbModel.Description);
                    cmd.AddParameterWithValue("@name_section", DbType.String, dbModel.SectionName);
                    cmd.AddParameterWithValue("@id_record", DbType.Guid, dbModel.RecordId);
                    cmd.AddParameterWithValue("@name_table", DbType.String, dbModel.TableName);
                    cmd.AddParameterWithValue("@file_path", DbType.String, dbModel.FilePath);

                    cmd.ExecuteNonQuery();
                    if (tr == null)
                    {
                        cmd.Transaction.Commit();
                    }

                    return true;
                }
                catch (Exception ex)
                {
                    // Only a transaction begun here is rolled back. The null-conditional call
                    // covers a failure in BeginTransaction itself, before any transaction was set.
                    if (tr == null && cmd != null)
                    {
                        cmd.Transaction?.Rollback();
                    }

                    // The error is logged and then wrapped, so callers see a general Exception
                    // that carries the original as its inner exception.
                    _logger.ErrorFormat("Произошла ошибка при создании записи в журнал действий пользователя: {0}", ex);
                    throw new Exception("Произошла ошибка при создании записи в журнал действий пользователя", ex);
                }
            }
        }

        /// <summary>
        /// Метод возвращает минимальную дату записи в журнале действий пользователя
        /// </summary>
        /// <returns>Дата</returns>
        public DateTime GetFirstUserActionLog()
        {
            // ExecuteScalar returns null when the query yields no rows, so an empty Logs table
            // gives the current time minus seven days.
            DateTime date = DateTime.Now.AddDays(-7);
            using (var command = _dbConnection.CreateCommand())
            {
                // The two dialects differ only in how the result is limited to one row: TOP 1 for
                // Access, LIMIT 1 for PostgreSQL.
                command.CommandText = _dbConnection.IsMSAccess() ? GET_FIRST_LOG_MA : GET_FIRST_LOG_PG;
                object result = command.ExecuteScalar();
                if (result != null)
                {
                    date = (DateTime)result;
                }
            }

            return date;
        }

        /// <summary>
        /// Метод возвращает минимальную дату записи в журнале действий пользователя (поиск производится по конкретной мануфактуре)
        /// </summary>
        /// <param name="batches">Идентификаторы мануфактур</param>
        /// <returns>Дата</returns>
        public DateTime GetFirstUserActionLog(IEnumerable<List<Guid>> batches)
        {
            // The result can only move earlier than this default. If batches give 3 and 10 days
            // ago, the result is 10 days ago. If they give only 3 days ago, it stays at now minus
            // 7 days.
            var date = DateTime.Now.AddDays(-7);
            string text;
            // Each batch becomes its own query. An empty sequence runs no queries and returns the
            // default.
            foreach (var batch in batches)
            {
                text = CreateGetFirstLogText(batch);
                using (var command = _dbConnection.CreateCommand())
                {
                    command.CommandText = text;
                    var result = command.ExecuteScalar();
                    // MIN over no matching rows still returns one row holding NULL, which arrives
                    // as DBNull.Value, so that case is checked besides null.
                    if (result != null && result != DBNull.Value)
                    {
                        var d = (DateTime)result;
                        if (d < date)
                        {
                            date = d;
                        }
                    }
                }
            }

            return date;
        }

        /// <summary>
        /// Метод создает текст команды для получения первой заиси в журнале действий пользователя
        /// </summary>
        /// <param name="ids">Идентификаторы мануфатур</param>
        /// <returns>Текст команды</returns>
        private string CreateGetFirstLogText(List<Guid> ids)
        {
            var isMSAccess = _dbConnection.IsMSAccess();
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("SELECT MIN(date_change) FROM Logs");
            if (isMSAccess)
            {
                // Access expects GUID literals in braces. The doubled braces in the format string
                // escape to literal braces, so each id is written as {id}.
                sb.AppendLine("WHERE manproc_id IN (" + string.Join(", ", ids.Select(i => string.Format("{{{0}}}", i))) + ")");
            }
            else
            {
                // PostgreSQL receives each GUID as a quoted string literal.
                sb.AppendLine("WHERE manproc_id IN (" + string.Join(", ", ids.Select(i => string.Format("'{0}'", i))) + ")");
            }

            return sb.ToString();
        }
    }
}
