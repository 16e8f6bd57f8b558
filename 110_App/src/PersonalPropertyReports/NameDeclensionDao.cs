/*
 * Persists DeclensionFIOInfo objects as JSON text in a NameDeclension table keyed by a Guid, over
 * a connection handed to the base DAO. Store asks Exists whether the id is present and then
 * updates or inserts; Fetch reads the row back and deserializes its JSON. The select uses TOP 1 or
 * LIMIT 1 depending on the base class's isPG flag, while one insert and one update statement serve
 * both databases. Each method takes an optional transaction for its command, and failures in
 * Insert, Update and Fetch are logged and rethrown as DaoException with the original as inner
 * exception.
 */
using System;
using System.Data;
using GARTARO.DBHelpers;
using log4net;
using OBVEVO.Domain.Declension;

namespace PersonalPropertyReports {

    internal class NameDeclensionDao : BaseDAO, IEntityStore<DeclensionFIOInfo> {
        /// <summary>
        /// Both selects return the whole row, and Fetch reads the JSON from ordinal 1, so the
        /// table's column order matters.
        /// </summary>
        private const string SSelectUsingSQL =
            "SELECT TOP 1 * FROM NameDeclension WHERE declension_id = @declension_id;";

        private const string SSelectPostgreSql =
            "SELECT * FROM NameDeclension WHERE declension_id = @declension_id LIMIT 1;";

        private const string SInsertUsingSQL =
            "INSERT INTO NameDeclension (declension_id, json) VALUES (@declension_id, @json)";

        private const string SUpdateUsingSQL =
            "UPDATE NameDeclension SET json = @json WHERE declension_id = @declension_id";

        private readonly ILog _log = LogManager.GetLogger(typeof(NameDeclensionDao));


        /// <summary>
        /// Основной конструктор для DAO
        /// </summary>
        internal NameDeclensionDao(IDbConnection conn) : base(conn) {
        }

        /// <summary>
        /// Вставляет новую запись или обновляет существующую запись DeclensionFIO
        /// </summary>
        public void Store(DeclensionFIOInfo info, ref Guid id, IDbTransaction tr = null) {
            // Если id пустой, то присваиваем новый гуид
            if (id == Guid.Empty) {
                // The new id is written back through ref, so the caller learns the key under which
                // the record was stored.
                id = Guid.NewGuid();
            }

            // The existence check and the write run as two separate commands on the same
            // connection and the given transaction.
            if (Exists(id, tr)) {
                Update(info, ref id, tr);
            }
            else {
                Insert(info, ref id, tr);
            }
        }

        public bool Exists(Guid id, IDbTransaction tx = null) {
            using (IDbCommand command = _conn.CreateCommand()) {
                if (tx != null) {
                    command.Transaction = tx;
                }

                command.CommandText = isPG ? NameDeclensionDao.SSelectPostgreSql : NameDeclensionDao.SSelectUsingSQL;
                command.AddParameterWithValue("@declension_id", DbType.Guid, id, _dbParamExtension);
                // ExecuteScalar returns null only when no row matches, so any found row counts as
                // present, whatever its first column holds.
                return command.ExecuteScalar() != null;
            }
        }

        /// <summary>
        /// Производит сохранение записи DeclensionFIO
        /// Если id Guid.Empty, то присваивает случайный Guid
        /// </summary>
        public void Insert(DeclensionFIOInfo info, ref Guid id, IDbTransaction tr = null) {
            // Если id пустой, то присваиваем новый гуид
            if (id == Guid.Empty) {
                // Insert can also be called directly, and an empty id gets a fresh Guid here just
                // as it does in Store.
                id = Guid.NewGuid();
            }

            try {
                // Serialization sits inside the try, so its failures are also wrapped in
                // DaoException.
                string json = Newtonsoft.Json.JsonConvert.SerializeObject(info);

                using (IDbCommand cmd = _conn.CreateCommand()) {
                    if (tr != null) {
                        cmd.Transaction = tr;
                    }

                    cmd.CommandText = NameDeclensionDao.SInsertUsingSQL;
                    cmd.AddParameterWithValue("@declension_id", DbType.Guid, id, _dbParamExtension);
                    cmd.AddParameterWithValue("@json", DbType.String, json, _dbParamExtension);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception e) {
                _log.Error("Ошибка при вставке объекта DeclensionFIO", e);
                throw new DaoException("Ошибка при вставке объекта DeclensionFIO", e);
            }
        }

        public void Update(DeclensionFIOInfo info, ref Guid id, IDbTransaction tr = null) {
            // Если id пустой, то присваиваем новый гуид
            if (id == Guid.Empty) {
                id = Guid.NewGuid();
            }

            try {
                string json = Newtonsoft.Json.JsonConvert.SerializeObject(info);

                using (IDbCommand cmd = _conn.CreateCommand()) {
                    if (tr != null) {
                        cmd.Transaction = tr;
                    }

                    cmd.CommandText = NameDeclensionDao.SUpdateUsingSQL;
                    cmd.AddParameterWithValue("@json", DbType.String, json, _dbParamExtension);
                    cmd.AddParameterWithValue("@declension_id", DbType.Guid, id, _dbParamExtension);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception e) {
                _log.Error($"Ошибка при обновлении объекта DeclensionFIO с Id = {id.ToString()}", e);
                throw new DaoException(
                    $"Ошибка при обновлении объекта DeclensionFIO с Id = {id.ToString()}", e);
            }
        }

        public DeclensionFIOInfo Fetch(Guid id, IDbTransaction tx = null) {
            try {
                using (IDbCommand command = _conn.CreateCommand()) {
                    command.CommandText = isPG ? NameDeclensionDao.SSelectPostgreSql : NameDeclensionDao.SSelectUsingSQL;
                    // Here the transaction is assigned even when null, which leaves the command
                    // without one.
                    command.Transaction = tx;
                    command.AddParameterWithValue("@declension_id", DbType.Guid, id, _dbParamExtension);
                    using (IDataReader dataReader = command.ExecuteReader()) {
                        // A missing row gives null, while a row with NULL or empty JSON gives a
                        // new empty object, so callers can tell the two apart.
                        if (!dataReader.Read()) {
                            return null;
                        }

                        DeclensionFIOInfo result;
                        if (dataReader.IsDBNull(1)) {
                            result = new DeclensionFIOInfo();
                        }
                        else {
                            String json = dataReader.GetString(1);
                            if (String.IsNullOrEmpty(json)) {
                                result = new DeclensionFIOInfo();
                            }
                            else {
                                // For the JSON text "null", Json.NET returns null here as well.
                                result = Newtonsoft.Json.JsonConvert.DeserializeObject<DeclensionFIOInfo>(json);
                            }
                        }

                        return result;
                    }
                }
            }
            catch (Exception e) {
                // The catch covers opening the reader, reading and deserializing, so every failure
                // reaches callers as DaoException.
                _log.Error($"Ошибка при получении объекта DeclensionFIO с Id = {id.ToString()}", e);
                throw new DaoException(
                    $"Ошибка при получении объекта DeclensionFIO с Id = {id.ToString()}", e);
            }
        }
    }
}
