using App.DocumentScanning;
using App.Resources;
using System;
using System.Data;
using System.Text;

namespace Persistence {
    /// <summary>
    /// Класс, дающий возможность получить данные о файлах и их связях с другими сущностями
    /// </summary>
    public class DocumentRepository {
        /// <summary>
        /// Закрытое поле. Подключение к БД
        /// </summary>
        private IDbConnection connection;

        /// <summary>
        /// Конструктор класса
        /// </summary>
        /// <param name="dbConnection">Подключение к БД</param>
        public DocumentRepository(IDbConnection dbConnection) {
            // The connection is only held; opening and closing it is left to the caller.
            connection = dbConnection;
        }

        /// <summary>
        /// Получает наименование файла
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Наименование файла</returns>
        public string GetTitle(Guid id, IDbTransaction transaction = null) {
            // A one-column lookup of the row matching the given Guid; a missing row or NULL yields
            // null.
            IDbCommand command = DatabaseHelpers.CreateGuidCommandForColumns(connection, StringTable.arw(), new[] { StringTable.Cwy() }, StringTable.CachedString748(), id);
            return ReadTitle(command, transaction);
        }

        /// <summary>
        /// Получает наименование файла по записи
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Наименование файла</returns>
        public string GetTitleByRecord(Guid id, IDbTransaction transaction = null) {
            // The query text is assembled from fixed string table pieces, and the id goes in only
            // as a parameter, never in the text.
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.CwZ());
            query.Append(StringTable.Cwz());
            query.Append(StringTable.CXA());
            query.Append(StringTable.bdQ());
            IDbCommand command = connection.CreateCommand();
            command.CommandText = query.ToString();
            // The same parameter name serves every ByRecord query, so each query piece must refer
            // to it by that name.
            DatabaseHelpers.AddParameter(command, StringTable.LocalText649(), id);
            return ReadTitle(command, transaction);
        }

        /// <summary>
        /// Закрытый метод, получающий значение наименования
        /// </summary>
        /// <param name="source">SQL-запрос</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Наименование</returns>
        /// <exception cref="Exception">При возникновении исключения, своего исключения</exception>
        private string ReadTitle(IDbCommand source, IDbTransaction transaction = null) {
            IDbCommand command = source;
            // Without a transaction the command runs on the connection alone; inside an open
            // transaction some providers reject a command not enlisted in it.
            if (transaction != null) {
                command.Transaction = transaction;
            }
            try {
                // The using disposes the command, so each command passed in is single-use.
                using (command) {
                    object result = command.ExecuteScalar();
                    if (!DatabaseHelpers.IsNull(result)) {
                        // Any scalar type is accepted and turned into text with ToString.
                        return result.ToString();
                    }
                    return null;
                }
            } catch (Exception ex) {
                // Every failure, the query included, is rethrown as a general Exception carrying
                // the original as the inner exception.
                throw new Exception(StringTable.CXa(), ex);
            }
        }

        /// <summary>
        /// Получает краткие сведения о документах, связанных с файлом
        /// </summary>
        /// <param name="id">Id файла, для которого необходимо получить связанные сведения</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Краткие сведения о документах</returns>
        public string GetPersonLabel(Guid id, IDbTransaction transaction = null) {
            // Column order matters: ReadPersonLabel reads the first as the full part and the other
            // two only for their first letters.
            string[] columns = { StringTable.LocalText704(), StringTable.LocalText705(), StringTable.LocalText706() };
            IDbCommand command = DatabaseHelpers.CreateGuidCommandForColumns(connection, StringTable.arw(), columns, StringTable.CachedString748(), id);
            return ReadPersonLabel(command, transaction);
        }

        /// <summary>
        /// Возвращает краткие сведения о записях, связанных с указанным файлом
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Краткие сведения</returns>
        public string GetPersonLabelByRecord(Guid id, IDbTransaction transaction = null) {
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.CXB());
            query.Append(StringTable.Cwz());
            query.Append(StringTable.CXA());
            query.Append(StringTable.bdQ());
            IDbCommand command = connection.CreateCommand();
            command.CommandText = query.ToString();
            DatabaseHelpers.AddParameter(command, StringTable.LocalText649(), id);
            return ReadPersonLabel(command, transaction);
        }

        /// <summary>
        /// Закрытый метод, получающий краткие сведения об объектах, связанных с файлом
        /// </summary>
        /// <param name="source">SQL-запрос</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Краткие сведения об объектах</returns>
        /// <exception cref="Exception">При возникновении исключения, своего исключения</exception>
        private string ReadPersonLabel(IDbCommand source, IDbTransaction transaction = null) {
            IDbCommand command = source;
            if (transaction != null) {
                command.Transaction = transaction;
            }
            try {
                string first = string.Empty;
                string second = string.Empty;
                string third = string.Empty;
                using (command) {
                    using (IDataReader reader = command.ExecuteReader()) {
                        // Only the first row is read; with no row, or NULL columns, the parts stay
                        // empty rather than null, so the Length checks below are safe.
                        if (reader.Read()) {
                            if (!reader.IsDBNull(0)) {
                                first = reader.GetString(0);
                            }
                            if (!reader.IsDBNull(1)) {
                                second = reader.GetString(1);
                            }
                            if (!reader.IsDBNull(2)) {
                                third = reader.GetString(2);
                            }
                        }
                    }
                }
                StringBuilder label = new StringBuilder();
                label.Append(StringTable.CHc());
                // The first column is always formatted in, even when empty.
                label.AppendFormat(StringTable.Rw(), first);
                // The separator is appended only if at least one initial follows, so no trailing
                // separator is left without initials.
                if (second.Length >= 1 || third.Length >= 1) {
                    label.Append(StringTable.d());
                    if (second.Length >= 1) {
                        // Only the first character is kept: second "Ivan" and third "Petrov" give
                        // "IP" after the separator.
                        label.Append(second[0]);
                    }
                    if (third.Length >= 1) {
                        label.Append(third[0]);
                    }
                }
                return label.ToString();
            } catch (Exception ex) {
                throw new Exception(StringTable.CXb(), ex);
            }
        }

        /// <summary>
        /// Получает категорию файла
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Категория файла</returns>
        public string GetCategory(Guid id, IDbTransaction transaction = null) {
            // Reads by a different table and key column than GetTitle, so the id here must be of
            // that entity.
            IDbCommand command = DatabaseHelpers.CreateGuidCommandForColumns(connection, StringTable.arJ(), new[] { StringTable.Ks() }, StringTable.bdP(), id);
            return ReadCategory(command, transaction);
        }

        /// <summary>
        /// Получает категорию файла по записи
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Категория файла</returns>
        public string GetCategoryByRecord(Guid id, IDbTransaction transaction = null) {
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.CXC());
            query.Append(StringTable.LocalText663());
            query.Append(StringTable.bdQ());
            IDbCommand command = connection.CreateCommand();
            command.CommandText = query.ToString();
            DatabaseHelpers.AddParameter(command, StringTable.LocalText649(), id);
            return ReadCategory(command, transaction);
        }

        /// <summary>
        /// Закрытый метод, получает категорию файла
        /// </summary>
        /// <param name="source">SQL-запрос</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Категория файла</returns>
        private string ReadCategory(IDbCommand source, IDbTransaction transaction = null) {
            // Unlike ReadTitle, exceptions are not wrapped here and reach the caller as the
            // provider threw them.
            using (IDbCommand command = source) {
                if (transaction != null) {
                    command.Transaction = transaction;
                }
                object result = command.ExecuteScalar();
                if (!DatabaseHelpers.IsNull(result)) {
                    return result.ToString();
                }
                return null;
            }
        }

        /// <summary>
        /// Получает наименование либо номер файла
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Наименование либо номер файла</returns>
        public string GetNumber(Guid id, IDbTransaction transaction = null) {
            // Same pattern as GetCategory but against its own table and key column; null means no
            // row or a NULL value.
            IDbCommand command = DatabaseHelpers.CreateGuidCommandForColumns(connection, StringTable.CXc(), new[] { StringTable.aqR() }, StringTable.CachedString742(), id);
            return ReadNumber(command, transaction);
        }

        /// <summary>
        /// Получает номер файла по записи
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Номер файла</returns>
        public string GetNumberByRecord(Guid id, IDbTransaction transaction = null) {
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.CXD());
            query.Append(StringTable.CRX());
            query.Append(StringTable.bdQ());
            IDbCommand command = connection.CreateCommand();
            command.CommandText = query.ToString();
            DatabaseHelpers.AddParameter(command, StringTable.LocalText649(), id);
            return ReadNumber(command, transaction);
        }

        /// <summary>
        /// Закрытый метод, получает номер файла
        /// </summary>
        /// <param name="source">SQL-запрос</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Номер файла</returns>
        private string ReadNumber(IDbCommand source, IDbTransaction transaction = null) {
            // Same as ReadCategory: a missing row or NULL gives null, and errors are not wrapped.
            using (IDbCommand command = source) {
                if (transaction != null) {
                    command.Transaction = transaction;
                }
                object result = command.ExecuteScalar();
                if (!DatabaseHelpers.IsNull(result)) {
                    return result.ToString();
                }
                return null;
            }
        }

        /// <summary>
        /// Выясняет, связан ли файл с записью
        /// </summary>
        /// <param name="id">Id файла</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Да (если связан) или нет (иначе)</returns>
        public bool HasRecord(Guid id, IDbTransaction transaction = null) {
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.CXd());
            query.Append(StringTable.amN());
            IDbCommand command = connection.CreateCommand();
            command.CommandText = query.ToString();
            if (transaction != null) {
                command.Transaction = transaction;
            }
            // The Guid type is set explicitly here, unlike the ByRecord queries, which rely on
            // AddParameter.
            DatabaseHelpers.AddTypedParameter(command, StringTable.LocalText649(), DbType.Guid, id);
            // The command is not disposed here.
            object result = command.ExecuteScalar();
            // NULL or no row counts as false; any other result must be a boolean, or the cast
            // throws InvalidCastException.
            return !DatabaseHelpers.IsNull(result) && (bool)result;
        }

        /// <summary>
        /// Выясняет, связан ли файл с указанными объектами
        /// </summary>
        /// <param name="fileId">Id файла</param>
        /// <param name="documentId">Id документа</param>
        /// <param name="recordId">Id записи</param>
        /// <param name="transaction">Объект транзакции</param>
        /// <returns>Да (если связан) или нет (иначе)</returns>
        public bool HasLink(Guid fileId, Guid documentId, Guid recordId, IDbTransaction transaction = null) {
            StringBuilder query = new StringBuilder();
            query.Append(StringTable.CXd());
            query.Append(StringTable.CXE());
            query.Append(StringTable.CXe());
            query.Append(StringTable.CXF());
            IDbCommand command = connection.CreateCommand();
            command.CommandText = query.ToString();
            if (transaction != null) {
                command.Transaction = transaction;
            }
            // Three separately named parameters; each must match the placeholder used in the query
            // pieces above.
            DatabaseHelpers.AddTypedParameter(command, StringTable.CachedString746(), DbType.Guid, fileId);
            DatabaseHelpers.AddTypedParameter(command, StringTable.vf(), DbType.Guid, documentId);
            DatabaseHelpers.AddTypedParameter(command, StringTable.VX(), DbType.Guid, recordId);
            object result = command.ExecuteScalar();
            // Same reading as HasRecord: only a true boolean result means linked.
            return !DatabaseHelpers.IsNull(result) && (bool)result;
        }
    }
}
