/*
 * Reads single values from the database by Guid for ArchiveStorage. Each public method builds an
 * IDbCommand on the shared connection, either through DBCommandsHelper.GetByIdCommand (table,
 * selected columns, key column, id) or by joining SQL fragments from Constants and binding the id
 * as a Guid parameter. It then attaches the optional transaction and runs the command. Scalar
 * results come back as strings or bools, and ExecuteFolderNameCommand turns a three-column row
 * into a folder name. Nothing here opens or closes the connection, so callers must pass one that
 * is already open.
 */
using System;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using DataTransfer_Console.Infrastructure;

namespace Contacts
{
    class ArchiveQueries
    {
        /// <summary>
        /// Every command is created on this connection. The class keeps the connection but never
        /// disposes it.
        /// </summary>
        private IDbConnection _connection;

        public ArchiveQueries(IDbConnection connection)
        {
            _connection = connection;
        }

        /// <summary>
        /// Selects the archive id column from the external document table where the document id
        /// matches. The result is returned as text, or null when the column holds a database null.
        /// </summary>
        public string GetNameById(Guid id, IDbTransaction transaction = null)
        {
            IDbCommand command = DBCommandsHelper.GetByIdCommand(_connection,
                Constants.ARCHIVE_EXTERNAL_DOCUMENT_TABLE_NAME,
                new[] { Constants.ARCHIVE_ID_COLUMN_NAME },
                Constants.DOCUMENT_ID_COLUMN_NAME,
                id);
            return ExecuteGuidCommand(command, transaction);
        }

        /// <summary>
        /// The four fragments are concatenated in this order (select, left outer join, on clause,
        /// where). The where fragment must reference the parameter named by ID_PARAMETER_NAME,
        /// which is bound below.
        /// </summary>
        public string GetDisplayNameById(Guid id, IDbTransaction transaction = null)
        {
            StringBuilder commandText = new StringBuilder();
            commandText.Append(Constants.ARCHIVE_SCITE_ID_BY_NOTICE_ID);
            commandText.Append(Constants.LEFT_OUTER_JOIN_FNS_DOC);
            commandText.Append(Constants.ARCHIVE_EXTERNAL_ON_ID);
            commandText.Append(Constants.WHERE_FNS_DOC_ID);

            IDbCommand command = _connection.CreateCommand();
            command.CommandText = commandText.ToString();
            // The id is bound as a typed Guid parameter rather than being written into the SQL
            // text.
            command.AddParameterWithValue(Constants.ID_PARAMETER_NAME, DbType.Guid, id);

            return ExecuteGuidCommand(command, transaction);
        }

        public string GetLabelById(Guid id, IDbTransaction transaction = null)
        {
            // ExecuteFolderNameCommand reads by position 0, 1, 2, so this column order must stay
            // id number, incoming letter, outgoing letter.
            string[] columns = new[]
            {
                Constants.ID_NUMBER_COLUMN_NAME,
                Constants.LETTER_IN_COLUMN_NAME,
                Constants.LETTER_OUT_COLUMN_NAME
            };
            IDbCommand command = DBCommandsHelper.GetByIdCommand(_connection,
                Constants.ARCHIVE_EXTERNAL_DOCUMENT_TABLE_NAME,
                columns,
                Constants.DOCUMENT_ID_COLUMN_NAME,
                id);
            return ExecuteFolderNameCommand(command, transaction);
        }

        /// <summary>
        /// Uses the same join and where fragments as GetDisplayNameById.
        /// ARCHIVE_LETTERS_BY_NOTICE_ID must yield the same three columns in the same positions
        /// that ExecuteFolderNameCommand expects.
        /// </summary>
        public string GetLabelByIdFromQuery(Guid id, IDbTransaction transaction = null)
        {
            StringBuilder commandText = new StringBuilder();
            commandText.Append(Constants.ARCHIVE_LETTERS_BY_NOTICE_ID);
            commandText.Append(Constants.LEFT_OUTER_JOIN_FNS_DOC);
            commandText.Append(Constants.ARCHIVE_EXTERNAL_ON_ID);
            commandText.Append(Constants.WHERE_FNS_DOC_ID);

            IDbCommand command = _connection.CreateCommand();
            command.CommandText = commandText.ToString();
            command.AddParameterWithValue(Constants.ID_PARAMETER_NAME, DbType.Guid, id);

            return ExecuteFolderNameCommand(command, transaction);
        }

        /// <summary>
        /// Внешний метод начального генератора нумерации по заявлениям
        /// Номер заявления с возможностью модификации
        /// </summary>
        public string GetCodeById(Guid id, IDbTransaction transaction = null)
        {
            IDbCommand command = DBCommandsHelper.GetByIdCommand(_connection,
                Constants.ARCHIVE_APPLICATION_TABLE_NAME,
                new[] { Constants.STAT_NUMBER_COLUMN_NAME },
                Constants.FNS_DOC_ID_COLUMN_NAME,
                id);
            // Assigned even when null, which leaves the command with no transaction.
            command.Transaction = transaction;

            using (command)
            {
                // This path goes through DBCommandsHelper.ExecuteScalar instead of the private
                // helpers, so its errors are not wrapped in the folder-name or guid error
                // messages.
                return DBCommandsHelper.ExecuteScalar<string>(command);
            }
        }

        /// <summary>
        /// Внешний метод получения даты подачи по заявлению 
        /// </summary>
        public string GetTitleById(Guid id, IDbTransaction transaction = null)
        {
            StringBuilder commandText = new StringBuilder();
            commandText.Append(Constants.CORACLE_SEED_APPLICATION_DATE);
            commandText.Append(Constants.FROM_FNS_DOC);
            commandText.Append(Constants.WHERE_FNS_DOC_ID);

            IDbCommand command = _connection.CreateCommand();
            command.CommandText = commandText.ToString();
            command.AddParameterWithValue(Constants.ID_PARAMETER_NAME, DbType.Guid, id);
            command.Transaction = transaction;

            using (command)
            {
                // Same pattern as GetCodeById, but with hand-built SQL over the document table;
                // the value is converted to string by the helper.
                return DBCommandsHelper.ExecuteScalar<string>(command);
            }
        }

        /// <summary>
        /// Looks up the external number column in the external application table by the external
        /// document id column.
        /// </summary>
        public string GetSlugById(Guid id, IDbTransaction transaction = null)
        {
            IDbCommand command = DBCommandsHelper.GetByIdCommand(_connection,
                Constants.EXTERNAL_APPLICATION_TABLE_NAME,
                new[] { Constants.EXTERNAL_NUMBER_COLUMN_NAME },
                Constants.EXTERNAL_DOC_ID_COLUMN_NAME,
                id);
            command.Transaction = transaction;

            using (command)
            {
                return DBCommandsHelper.ExecuteScalar<string>(command);
            }
        }

        /// <summary>
        /// Внешний метод получения номера и дати первого дополнения к заявлению, которое не попали в раздел 18 заявления, и которые были добавлены отдельно или скомбинированы с заявлением в одну дату, с   коротким форматом даты. 
        /// Если существует более одного такого дополнения, то вывод осуществляется для первого введенного дополнения.
        /// </summary>
        public string GetUrlById(Guid id, IDbTransaction transaction = null)
        {
            StringBuilder commandText = new StringBuilder();
            commandText.Append(Constants.ADDITIONAL_APPLICATION_DATE_SHORT);
            commandText.Append(Constants.INNER_JOIN_SECTION_12_DETAIL);
            commandText.Append(Constants.WHERE_FNS_DOC_ID);

            IDbCommand command = _connection.CreateCommand();
            command.CommandText = commandText.ToString();
            command.AddParameterWithValue(Constants.ID_PARAMETER_NAME, DbType.Guid, id);
            command.Transaction = transaction;

            using (command)
            {
                // Returns whatever first value ExecuteScalar<string> yields for the joined query.
                return DBCommandsHelper.ExecuteScalar<string>(command);
            }
        }

        /// <summary>
        /// Answers whether a subfolder row exists for the document.
        /// ArchiveStorage.BuildPathWithFlag uses the answer to decide whether an extra directory
        /// level goes into the path.
        /// </summary>
        public bool ExistsById(Guid id, IDbTransaction transaction = null)
        {
            StringBuilder commandText = new StringBuilder();
            commandText.Append(Constants.SELECT_EXISTS);
            commandText.Append(Constants.FROM_SUBFOLDER_WHERE_DOC_ID);

            IDbCommand command = _connection.CreateCommand();
            command.CommandText = commandText.ToString();
            // Set only when a transaction is supplied, so a null argument leaves the command's
            // transaction unset.
            if (transaction != null)
            {
                command.Transaction = transaction;
            }
            command.AddParameterWithValue(Constants.ID_PARAMETER_NAME, DbType.Guid, id);

            return DBCommandsHelper.ExecuteScalar<bool>(command);
        }

        public bool ExistsByKeys(Guid archiveId, Guid myFileId, Guid externalGuid, IDbTransaction transaction = null)
        {
            StringBuilder commandText = new StringBuilder();
            commandText.Append(Constants.SELECT_EXISTS);
            commandText.Append(Constants.FROM_SUBFOLDER);
            commandText.Append(Constants.JOIN_SUBFOLDER_DOCUMENT);
            commandText.Append(Constants.WHERE_SUBFOLDER_KEYS);

            IDbCommand command = _connection.CreateCommand();
            command.CommandText = commandText.ToString();
            if (transaction != null)
            {
                command.Transaction = transaction;
            }
            // The three parameter names must match the placeholders in WHERE_SUBFOLDER_KEYS; each
            // is bound as a Guid.
            command.AddParameterWithValue(Constants.ARCHIVE_ID_PARAMETER_NAME, DbType.Guid, archiveId);
            command.AddParameterWithValue(Constants.FILE_ID_PARAMETER_NAME, DbType.Guid, myFileId);
            command.AddParameterWithValue(Constants.EXTERNAL_ID_PARAMETER_NAME, DbType.Guid, externalGuid);

            return DBCommandsHelper.ExecuteScalar<bool>(command);
        }

        #region private methods

        /// <summary>
        /// Returns the first column of the first row as text, or null when it is a database null.
        /// Any exception from execution or conversion is rethrown as a plain Exception with the
        /// ERROR_IVALID_SORT_TYPE message and the original as its inner exception.
        /// </summary>
        private string ExecuteGuidCommand(IDbCommand command, IDbTransaction transaction = null)
        {
            IDbCommand preparedCommand = command;
            // A transaction already set on the command is kept when none is passed here.
            if (transaction != null)
            {
                preparedCommand.Transaction = transaction;
            }
            try
            {
                using (preparedCommand)
                {
                    object value = preparedCommand.ExecuteScalar();
                    if (!DBCommandsHelper.IsDbNull(value))
                    {
                        return value.ToString();
                    }
                    return null;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(Constants.ERROR_IVALID_SORT_TYPE, ex);
            }
        }

        /// <summary>
        /// Reads only the first row. Each of the three columns that is a database null stays empty,
        /// and a non-string column makes GetString throw, which is caught and wrapped below.
        /// </summary>
        private string ExecuteFolderNameCommand(IDbCommand command, IDbTransaction transaction = null)
        {
            IDbCommand preparedCommand = command;
            if (transaction != null)
            {
                preparedCommand.Transaction = transaction;
            }
            try
            {
                // Starting from empty strings means that a missing row or null columns still
                // produce a name, and the Length checks below never see null.
                string idNumber = string.Empty;
                string letterIn = string.Empty;
                string letterOut = string.Empty;
                using (preparedCommand)
                {
                    using (IDataReader reader = preparedCommand.ExecuteReader())
                    {
                        // With no row, the result is only ARCHIVE_PREFIX plus the directory format
                        // applied to an empty id number.
                        if (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                idNumber = reader.GetString(0);
                            }
                            if (!reader.IsDBNull(1))
                            {
                                letterIn = reader.GetString(1);
                            }
                            if (!reader.IsDBNull(2))
                            {
                                letterOut = reader.GetString(2);
                            }
                        }
                    }
                }

                StringBuilder folderName = new StringBuilder();
                folderName.Append(Constants.ARCHIVE_PREFIX);
                folderName.AppendFormat(Constants.DIRECTORY_NAME_FOR_SSCITE, idNumber);
                // The separator is added only when at least one letter exists. Example: idNumber
                // "12", letterIn "Вх", letterOut "" gives prefix + formatted "12" + separator +
                // "В".
                if (letterIn.Length >= 1 || letterOut.Length >= 1)
                {
                    folderName.Append(Constants.SEPARATOR);
                    if (letterIn.Length >= 1)
                    {
                        folderName.Append(letterIn[0]);
                    }
                    if (letterOut.Length >= 1)
                    {
                        folderName.Append(letterOut[0]);
                    }
                }
                return folderName.ToString();
            }
            catch (Exception ex)
            {
                // Wraps any failure in the block, including formatting errors, with the
                // folder-name read message.
                throw new Exception(Constants.ERROR_FOLDER_NAME_READ, ex);
            }
        }

        #endregion
    }
}
