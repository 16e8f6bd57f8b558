/*
 * Reads and writes mark definitions in the MailMark table and the code_mark column of MailIn
 * records. When built with a connection, every method uses it directly and calls BeginTransaction
 * on it, so it must already be open. Without one, reads pass a null transaction to the base
 * executer, and writes open a connection from configuration, use it for one transaction and
 * dispose it. Each write method runs all its per-item UPDATE statements in one ReadCommitted
 * transaction, so a batch is applied whole or rolled back. Write errors are logged and rolled back
 * but not rethrown, so callers get no signal that nothing changed.
 */
using GARTARO.DBHelpers;
using GARTARO.MailMark.Interface;
using GARTARO.MailMark.Model;
using log4net;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace GARTARO.MailMark.Data
{
    internal class MailMarkDAO
        : BaseDAOCommandExecuter<MailMarkModel>
        , IMailMarkDAO<MailMarkModel, short>
    {
        /// <summary>
        /// Caller-owned connection; null means each write opens and disposes its own. This class
        /// never opens or closes it.
        /// </summary>
        private readonly IDbConnection _connection;
        private readonly ILog _log = LogManager.GetLogger(typeof(MailMarkDAO));

        public MailMarkDAO(IDbConnection connection = null)
            => _connection = connection;

        /// <summary>
        /// The query is built from fixed text only; onlyNamed drops rows whose name is NULL or
        /// empty, and rows come back ordered by code_number.
        /// </summary>
        public IEnumerable<MailMarkModel> GetAll(bool onlyNamed = true)
        {
            string query = $"SELECT * FROM MailMark";
            if (onlyNamed)
                query += " WHERE name IS NOT NULL AND name <> ''";
            query += " ORDER BY code_number";
            if (_connection != null)
            {
                // With a shared connection the read runs in its own ReadCommitted transaction,
                // which is committed right after the reader call.
                using (var transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted))
                {
                    var result = ExecuteReader(query, ReadAsMailMarkModel, null, transaction);
                    transaction.Commit();
                    return result;
                }
            }
            else
                return ExecuteReader(query, ReadAsMailMarkModel, null, null);
        }

        /// <summary>
        /// Looks up one mark by code_number and returns null when no row matches. The column name
        /// comes from ToSnakeCase on the property name, the same way ReadAsMailMarkModel finds its
        /// columns, so renaming CodeNumber changes the column this query expects.
        /// </summary>
        public MailMarkModel GetById(short id)
        {
            string query = $"SELECT * FROM MailMark WHERE {nameof(MailMarkModel.CodeNumber).ToSnakeCase()} = @code_number";
            // The id is bound as an Int16 parameter rather than written into the SQL text.
            var idParam = new ParameterInfo
            {
                DbType = DbType.Int16,
                Name = "@code_number",
                Value = id
            };

            if (_connection != null)
            {
                using (var transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted))
                {
                    var result = ExecuteReader(query, ReadAsMailMarkModel, new[] { idParam }, transaction)
                        .FirstOrDefault();
                    transaction.Commit();
                    return result;
                }
            }
            else
                return ExecuteReader(query, ReadAsMailMarkModel, new[] { idParam }, null)
                        .FirstOrDefault();
        }

        /// <summary>
        /// Sets code_mark to markId on each listed MailIn record, one UPDATE per id. An empty id
        /// list commits an empty transaction; ids with no matching record update nothing and raise
        /// no error.
        /// </summary>
        public void AddMarkToMails(IEnumerable<Guid> mailIds, short markId)
        {
            string query = "UPDATE MailIn SET code_mark = @markId WHERE mail_id = @mailId";
            IDbConnection connection;
            // Uses the caller's connection as is; otherwise takes one from configuration through
            // GetConnection and opens it here.
            if (_connection != null)
                connection = _connection;
            else
            {
                connection = GetConnection();
                connection.Open();
            }

            using (var transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    foreach (var mailId in mailIds)
                    {
                        // A new parameter array is built for each mail; markId is the same in all
                        // of them.
                        var parameters = new[]
                        {
                            new ParameterInfo
                            {
                                DbType = DbType.Int16,
                                Name = "@markId",
                                Value = markId
                            },
                            new ParameterInfo
                            {
                                DbType = DbType.Guid,
                                Name = "@mailId",
                                Value = mailId
                            }
                        };

                        ExecuteNonQuery(query, parameters, transaction);
                    }

                    // Commits only after every UPDATE has succeeded, so either all listed mails
                    // get the mark or, after the rollback below, none do.
                    transaction.Commit();
                }
                catch (Exception ex)
                {
                    // The exception is logged and swallowed; the method returns normally even
                    // though the whole batch was rolled back.
                    _log.Error("Произошла ошибка при попытке добавить отметки для записей делопроизводства.", ex);
                    transaction.Rollback();
                }
            }
            // Only a connection this method opened is disposed; the caller's connection stays
            // open.
            if (_connection == null)
            {
                if (connection == null)
                    return;
                connection.Dispose();
            }
        }

        /// <summary>
        /// Same pattern as AddMarkToMails, but sets code_mark to NULL for each listed mail id.
        /// </summary>
        public void ClearMarks(IEnumerable<Guid> mailIds)
        {
            string query = "UPDATE MailIn SET code_mark = NULL WHERE mail_id = @mailId";
            IDbConnection connection;
            if (_connection != null)
                connection = _connection;
            else
            {
                connection = GetConnection();
                connection.Open();
            }

            using (var transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    foreach (var mailId in mailIds)
                    {
                        var parameters = new[]
                        {
                            new ParameterInfo
                            {
                                DbType = DbType.Guid,
                                Name = "@mailId",
                                Value = mailId
                            }
                        };

                        ExecuteNonQuery(query, parameters, transaction);
                    }

                    transaction.Commit();
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при попытке снять отметки для записей делопроизводства.", ex);
                    transaction.Rollback();
                }
            }
            if (_connection == null)
            {
                if (connection == null)
                    return;
                connection.Dispose();
            }
        }

        /// <summary>
        /// Returns the shared connection if there is one, else a connection from configuration; the
        /// write methods call it only when _connection is null and open the result themselves.
        /// </summary>
        protected override IDbConnection GetConnection()
            => _connection ?? DbConnectionUtils.GetConnectionByConfig();

        /// <summary>
        /// Maps the current reader row, resolving column ordinals from the snake_case forms of the
        /// property names. A NULL name or color_code becomes an empty string, so unnamed marks read
        /// back with Name "" rather than null.
        /// </summary>
        private MailMarkModel ReadAsMailMarkModel(IDataReader reader)
        {
            var idOrdinal = reader.GetOrdinal(nameof(MailMarkModel.CodeNumber).ToSnakeCase());
            var nameOrdinal = reader.GetOrdinal(nameof(MailMarkModel.Name).ToSnakeCase());
            var colorCodeOrdinal = reader.GetOrdinal(nameof(MailMarkModel.ColorCode).ToSnakeCase());
            return new MailMarkModel
            {
                CodeNumber = reader.GetInt16(idOrdinal),
                Name = reader.IsDBNull(nameOrdinal) ? string.Empty : reader.GetString(nameOrdinal),
                ColorCode = reader.IsDBNull(colorCodeOrdinal) ? string.Empty : reader.GetString(colorCodeOrdinal)
            };
        }

        /// <summary>
        /// Writes name and color_code for each mark by code_number in one transaction; a
        /// code_number with no row is skipped without error. Name and ColorCode are bound exactly
        /// as given.
        /// </summary>
        public void UpdateMarks(IEnumerable<MailMarkModel> marks)
        {
            string query = "UPDATE MailMark SET name = @name, color_code = @color WHERE code_number = @id";
            IDbConnection connection;
            if (_connection != null)
                connection = _connection;
            else
            {
                connection = GetConnection();
                connection.Open();
            }

            using (var transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    foreach (var mark in marks)
                    {
                        var parameters = new[]
                        {
                            new ParameterInfo
                            {
                                DbType = DbType.String,
                                Name = "@name",
                                Value = mark.Name
                            },
                            new ParameterInfo
                            {
                                DbType = DbType.String,
                                Name = "@color",
                                Value = mark.ColorCode
                            },
                            new ParameterInfo
                            {
                                DbType = DbType.Int16,
                                Name = "@id",
                                Value = mark.CodeNumber
                            }
                        };

                        ExecuteNonQuery(query, parameters, transaction);
                    }

                    transaction.Commit();
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при сохранении данных отметок делопроизводства.", ex);
                    transaction.Rollback();
                }
            }
            if (_connection == null)
            {
                if (connection == null)
                    return;
                connection.Dispose();
            }
        }

        /// <summary>
        /// Clears code_mark on every MailIn record that points at any of the given mark ids, one
        /// UPDATE per id. The controller calls this after UpdateMarks with the ids of marks whose
        /// name was emptied.
        /// </summary>
        public void RemoveMailLinks(IEnumerable<short> markIds)
        {
            string query = "UPDATE MailIn SET code_mark = NULL WHERE code_mark = @markId";
            IDbConnection connection;
            if (_connection != null)
                connection = _connection;
            else
            {
                connection = GetConnection();
                connection.Open();
            }

            using (var transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    foreach (short markId in markIds)
                    {
                        var parameters = new[]
                        {
                            new ParameterInfo
                            {
                                DbType = DbType.Int16,
                                Name = "@markId",
                                Value = markId
                            }
                        };

                        ExecuteNonQuery(query, parameters, transaction);
                    }

                    transaction.Commit();
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при попытке снять отметки для записей делопроизводства.", ex);
                    transaction.Rollback();
                }
            }
            if (_connection == null)
            {
                if (connection == null)
                    return;
                connection.Dispose();
            }
        }
    }
}
