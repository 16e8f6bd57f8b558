namespace App.Mail.Tracking
{
    using System;
    using System.Data;
    using System.IO;
    using System.Text;
    using global::App.DocumentScanning;
    using global::App.Resources;
    using global::Persistence;

    /// <summary>
    /// Переносит каталог записи на новое место и отмечает перенос в базе данных.
    /// </summary>
    internal class FolderStore
    {
        /// <summary>
        /// Сведения об обрабатываемой записи.
        /// </summary>
        private class RecordInfo
        {
            /// <summary>
            /// Возвращает идентификатор обрабатываемой записи.
            /// </summary>
            public Guid GetId() => this.id;

            /// <summary>
            /// Задаёт идентификатор обрабатываемой записи.
            /// </summary>
            public void SetId(Guid value)
            {
                this.id = value;
            }

            /// <summary>
            /// Возвращает идентификатор связанной записи.
            /// </summary>
            public Guid GetLinkedId() => this.linkedId;

            /// <summary>
            /// Задаёт идентификатор связанной записи.
            /// </summary>
            public void SetLinkedId(Guid value)
            {
                this.linkedId = value;
            }

            /// <summary>
            /// Возвращает признак, установлен ли флаг переноса записи.
            /// </summary>
            public bool IsActive() => this.isActive;

            /// <summary>
            /// Задаёт признак, установлен ли флаг переноса записи.
            /// </summary>
            public void SetActive(bool value)
            {
                this.isActive = value;
            }

            /// <summary>
            /// Идентификатор обрабатываемой записи.
            /// </summary>
            private Guid id = Guid.Empty;

            /// <summary>
            /// Идентификатор связанной записи.
            /// </summary>
            private Guid linkedId = Guid.Empty;

            /// <summary>
            /// `true`, если флаг переноса установлен; иначе - `false`.
            /// </summary>
            private bool isActive = false;
        }

        /// <summary>
        /// Данные для подключения к базе данных.
        /// </summary>
        private IDbConnection connection;

        /// <summary>
        /// Инициализирует экземпляр <see cref="FolderStore"/>.
        /// </summary>
        /// <param name="connection">
        /// Данные для подключения к базе данных.
        /// </param>
        public FolderStore(IDbConnection connection)
        {
            this.connection = connection;
        }

        /// <summary>
        /// Переносит каталог указанной записи на новое место и отмечает перенос в базе данных.
        /// </summary>
        /// <param name="id">
        /// Идентификатор обрабатываемой записи.
        /// </param>
        public void ReplaceRecordFolder(Guid id)
        {
            IDbTransaction transaction = null;
            RecordInfo recordInfo = null;
            string oldPath = string.Empty;
            string newPath = string.Empty;

            try
            {
                // First transaction: read the record and, if the flag is not yet set, set it and
                // take both the old and the new folder path inside the same snapshot.
                transaction = this.connection.BeginTransaction(IsolationLevel.ReadCommitted);

                recordInfo = this.GetRecordInfo(id, transaction);

                // Records already flagged skip the folder move entirely; the method then ends
                // after this transaction.
                if (!recordInfo.IsActive())
                {
                    DocumentStorage storage = new DocumentStorage(this.connection);
                    // Old path must be read before the flag changes, because the storage path
                    // below is taken again after the update and is expected to differ.
                    oldPath = storage.GetDirectoryPath(id, transaction);

                    bool rbFromEfrsb = true;
                    this.UpdateSyncFlag(id, rbFromEfrsb, transaction);

                    // New path is read after the flag update within the same transaction, so it
                    // reflects the uncommitted flag.
                    newPath = storage.GetDirectoryPath(id, transaction);

                    recordInfo.SetActive(true);
                }
                else
                {
                    recordInfo.SetActive(false);
                }

                transaction.Commit();
                // Cleared so that the catch below does not roll back an already committed
                // transaction.
                transaction = null;
            }
            catch (Exception ex)
            {
                // Also reached when GetRecordInfo returns null for an unknown id, since IsActive
                // is then called on null.
                transaction?.Rollback();

                throw new DataMappingException(StringTable.CqT(), ex);
            }

            // After the commit, IsActive is true only when this call set the flag; otherwise there
            // is nothing to move.
            if (!recordInfo.IsActive())
            {
                return;
            }

            try
            {
                // Родительский каталог нового пути
                string efrsbDirectory = this.GetSyncDirectory(newPath);

                if (!string.IsNullOrEmpty(efrsbDirectory) && !Directory.Exists(efrsbDirectory))
                {
                    // Parent of the new folder is created first, since Directory.Move does not
                    // create missing parents.
                    _ = Directory.CreateDirectory(efrsbDirectory);
                }

                this.SynchronizeDirectories(oldPath, newPath);
            }
            catch (Exception ex)
            {
                // Compensation: the flag was already committed, so a failed move is undone by
                // clearing it in a new transaction.
                try
                {
                    transaction = this.connection.BeginTransaction(IsolationLevel.ReadCommitted);

                    bool rbFromEfrsb = false;
                    this.UpdateSyncFlag(id, rbFromEfrsb, transaction);

                    transaction.Commit();
                    transaction = null;
                }
                catch (Exception rollbackException)
                {
                    transaction?.Rollback();

                    var message = new StringBuilder();
                    message.Append(StringTable.Cqt());
                    message.AppendFormat(StringTable.CqU(), ex.Message);
                    message.AppendFormat(StringTable.Cqu(), rollbackException.Message);

                    // If clearing the flag also fails, both messages are combined, and the
                    // database flag stays set while the folder stays where it was.
                    throw new Exception(message.ToString(), ex);
                }

                // Rethrowing this way resets the stack trace of the original move failure.
                throw ex;
            }

            try
            {
                // Third transaction, run only after a successful move: linked records are marked
                // only if none is marked yet.
                transaction = this.connection.BeginTransaction(IsolationLevel.ReadCommitted);

                if (this.HasNoMarkedRecords(recordInfo.GetLinkedId(), transaction))
                {
                    this.MarkLinkedRecords(recordInfo.GetLinkedId(), transaction);
                }

                transaction.Commit();
                transaction = null;
            }
            catch (Exception ex)
            {
                transaction?.Rollback();

                throw new DataMappingException(StringTable.CqV(), ex);
            }
        }

        /// <summary>
        /// Возвращает родительский каталог указанного пути с сохранением префикса узла.
        /// </summary>
        /// <param name="newPath">
        /// Путь к каталогу.
        /// </param>
        /// <returns>
        /// Путь к родительскому каталогу или `null`, если его нет.
        /// </returns>
        private string GetSyncDirectory(string newPath)
        {
            string directory = null;

            string hostName = null;
            // A network-style prefix is detected in two forms and kept intact (its index plus two
            // characters), so that trimming backslashes below does not strip it.
            int doubleHostNameIndex = newPath.IndexOf(StringTable.nw());
            int doubleDoubleHostNameIndex = newPath.IndexOf(StringTable.BMp());

            if (doubleHostNameIndex != -1)
            {
                hostName = newPath.Substring(0, doubleHostNameIndex + 2);
            }
            else if (doubleDoubleHostNameIndex != -1)
            {
                hostName = newPath.Substring(0, doubleDoubleHostNameIndex + 2);
            }

            if (hostName != null)
            {
                // Path without the host prefix, stripped of leading and trailing backslashes
                // before the parent is searched for.
                directory = newPath.Substring(hostName.Length).Trim('\\');
            }
            else
            {
                directory = newPath.Trim('\\');
            }

            int parentEnd = directory.LastIndexOf('\\');

            // A separator at index zero or none at all means there is no parent, and null is
            // returned.
            if (parentEnd != -1 && parentEnd >= 1)
            {
                directory = directory.Substring(0, parentEnd);
            }
            else
            {
                directory = null;
            }

            if (hostName != null && directory != null)
            {
                // Prefix is put back only when a parent was found; null stays null.
                directory = hostName + directory;
            }

            return directory;
        }

        /// <summary>
        /// Возвращает путь к родительскому каталогу указанного.
        /// </summary>
        /// <param name="path">
        /// Путь к каталогу, родительский которого необходимо вернуть.
        /// </param>
        /// <returns>
        /// Путь к родительскому каталогу.
        /// </returns>
        private string GetParentDirectory(string path)
        {
            DirectoryInfo directoryInfo = new DirectoryInfo(path);

            if (directoryInfo.Parent != null)
            {
                return directoryInfo.Parent.FullName;
            }

            return null;
        }

        /// <summary>
        /// Синхронизирует два указанных каталога - old (что синхронизировать) и new (куда синхронизировать).
        /// </summary>
        /// <param name="oldPath">
        /// Путь к синхронизируемому каталогу.
        /// </param>
        /// <param name="newPath">
        /// Путь к каталогу, с которым необходимо синхронизироваться.
        /// </param>
        private void SynchronizeDirectories(string oldPath, string newPath)
        {
            // Синхронизируемого каталога не существует, то ничего делать не надо
            if (Directory.Exists(oldPath) == false)
            {
                return;
            }

            // Есть каталог, с которым необходимо синхронизироваться - меняем его имя на другое
            if (Directory.Exists(newPath))
            {
                // An existing target is renamed aside, not deleted, so its contents are kept under
                // a numbered name.
                string newPathTmpDirectory = this.GetTemporaryPath(newPath);

                try
                {
                    Directory.Move(newPath, newPathTmpDirectory);
                }
                catch (Exception ex)
                {
                    throw new ApplicationException(string.Format(StringTable.Cqv(), newPath, newPathTmpDirectory), ex);
                }
            }

            // Переносим oldPath -> newPath
            try
            {
                // Runs whether or not a target was moved aside; if it fails after the rename, the
                // renamed copy is not restored.
                Directory.Move(oldPath, newPath);
            }
            catch (Exception ex)
            {
                throw new ApplicationException(string.Format(StringTable.Cqv(), oldPath, newPath), ex);
            }
        }

        /// <summary>
        /// Возвращает путь к временному каталогу, полученному из <paramref name="path"/>.
        /// </summary>
        /// <param name="path">
        /// Каталог, по пути которого необходимо получить путь к временному каталогу .
        /// </param>
        /// <returns>
        /// Путь к временному каталогу.
        /// </returns>
        private string GetTemporaryPath(string path)
        {
            int i = 1;

            // Tries numbers 1, 2, 3, … until the formatted path is free; the format is applied
            // twice, so the result is the first free one found.
            for (; Directory.Exists(string.Format(StringTable.aLU(), path, i)); i++)
            {
            }

            return string.Format(StringTable.aLU(), path, i);
        }

        /// <summary>
        /// Устанавливает или снимает флаг переноса указанной записи.
        /// </summary>
        /// <param name="id">
        /// Идентификатор обрабатываемой записи.
        /// </param>
        /// <param name="synchronizeFromEfrsb">
        /// `true`, если флаг необходимо установить; иначе - `false`.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакции.
        /// </param>
        private void UpdateSyncFlag(Guid id, bool synchronizeFromEfrsb, IDbTransaction transaction)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.CqW());
            sql.Append(StringTable.amN());

            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    command.Transaction = transaction;

                    DatabaseHelpers.AddTypedParameter(command, StringTable.aib(), DbType.Boolean, synchronizeFromEfrsb);

                    // Setting the flag stamps the current local time; clearing it writes a
                    // database null to the same column.
                    if (synchronizeFromEfrsb)
                    {
                        DatabaseHelpers.AddTypedParameter(command, StringTable.aNb(), DbType.DateTime, DateTime.Now);
                    }
                    else
                    {
                        DatabaseHelpers.AddTypedParameter(command, StringTable.aNb(), DbType.DateTime, DBNull.Value);
                    }

                    DatabaseHelpers.AddTypedParameter(command, StringTable.LocalText649(), DbType.Guid, id);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.CqT(), ex);
            }
        }

        /// <summary>
        /// Устанавливает флаг у записей, связанных с указанной.
        /// </summary>
        /// <param name="id">
        /// Идентификатор связанной записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакции.
        /// </param>
        private void MarkLinkedRecords(Guid id, IDbTransaction transaction)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.Cqw());
            sql.Append(StringTable.bdo());

            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    command.Transaction = transaction;

                    DatabaseHelpers.AddTypedParameter(command, StringTable.aib(), DbType.Boolean, true);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.vf(), DbType.Guid, id);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.CqV(), ex);
            }
        }

        /// <summary>
        /// Возвращает признак отсутствия отмеченных записей, связанных с указанной.
        /// </summary>
        /// <param name="id">
        /// Идентификатор связанной записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        /// <returns>
        /// `true`, если количество таких записей не получено или равно нулю; иначе - `false`.
        /// </returns>
        private bool HasNoMarkedRecords(Guid id, IDbTransaction transaction)
        {
            StringBuilder sql = new StringBuilder();

            // Query start differs by provider; the rest of the statement is shared.
            if (DatabaseHelpers.IsPostgres(this.connection))
            {
                sql.Append(StringTable.CqX());
            }
            else
            {
                sql.Append(StringTable.Cqx());
            }

            sql.Append(StringTable.CqY());
            sql.Append(StringTable.Cqy());

            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    command.Transaction = transaction;

                    DatabaseHelpers.AddTypedParameter(command, StringTable.aib(), DbType.Boolean, true);
                    DatabaseHelpers.AddTypedParameter(command, StringTable.vf(), DbType.Guid, id);

                    var result = command.ExecuteScalar();

                    // Null result is treated as zero marked records.
                    if (DatabaseHelpers.IsNull(result))
                    {
                        return true;
                    }

                    // Direct unbox to int: a provider returning another numeric type for the count
                    // throws InvalidCastException, wrapped below.
                    return (int)result == 0;
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.CqZ(), ex);
            }
        }

        /// <summary>
        /// Возвращает сведения об обрабатываемой записи.
        /// </summary>
        /// <param name="id">
        /// Идентификатор обрабатываемой записи.
        /// </param>
        /// <param name="transaction">
        /// Используемая транзакция.
        /// </param>
        /// <returns>
        /// Сведения о записи или `null`, если запись не найдена.
        /// </returns>
        private RecordInfo GetRecordInfo(Guid id, IDbTransaction transaction)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.Cqz());
            sql.Append(StringTable.amN());

            try
            {
                using (IDbCommand command = this.connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    command.Transaction = transaction;

                    DatabaseHelpers.AddTypedParameter(command, StringTable.LocalText649(), DbType.Guid, id);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        // Only the first row is read; columns are expected as id, linked id, flag,
                        // and a database null in any of them makes the Get calls throw.
                        if (reader.Read())
                        {
                            RecordInfo recordInfo = new RecordInfo();
                            recordInfo.SetId(reader.GetGuid(0));
                            recordInfo.SetLinkedId(reader.GetGuid(1));
                            recordInfo.SetActive(reader.GetBoolean(2));

                            return recordInfo;
                        }

                        return null;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.CRA(), ex);
            }
        }
    }
}
