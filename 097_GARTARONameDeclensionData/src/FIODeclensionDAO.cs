/*
 * Stores declension data for a person's name as one JSON document per row in the NameDeclension
 * table, keyed by a GUID. AddOrUpdate checks for the row with ExistsById, then calls Insert or
 * Update. It passes the same optional transaction to each step. Writes serialize the whole entity
 * with Json.NET, and GetById deserializes it back. Insert, Update and GetById log their failures
 * and rethrow them wrapped in FIODeclensionDAOException.
 */
using System;
using System.Data;
using log4net;
using GARTARO.DBHelpers;
using GARTARO.NameDeclension.Data.Interfaces;
using OBVEVO.Domain.Declension;
using Newtonsoft.Json;

namespace GARTARO.NameDeclension.Data {
    internal class FIODeclensionDAO : BaseDAO, INameDeclensionDAO<DeclensionFIOInfo> {

        private readonly ILog _log = LogManager.GetLogger(typeof(FIODeclensionDAO));

        /// <summary>
        /// The two lookup texts differ only in row-limiting syntax: TOP for SQL Server style and
        /// LIMIT for PostgreSQL. isPG picks one at each call.
        /// </summary>
        const string SELECT_FIRST_QUERY_MSA = "SELECT TOP 1 * FROM NameDeclension WHERE declension_id = @declension_id;";

        const string SELECT_FIRST_QUERY_PG = "SELECT * FROM NameDeclension WHERE declension_id = @declension_id LIMIT 1;";

        const string ADD_QUERY = "INSERT INTO NameDeclension (declension_id, json) VALUES (@declension_id, @json)";

        const string UPDATE_QUERY = "UPDATE NameDeclension SET json = @json WHERE declension_id = @declension_id";

        internal FIODeclensionDAO(IDbConnection connection) : base(connection) {
            

        }

        /// <summary>
        /// The id is passed by ref so that a generated key reaches the caller. An empty id is
        /// replaced with a new GUID before the existence check, which then normally finds no row
        /// and leads to Insert.
        /// </summary>
        public void AddOrUpdate(DeclensionFIOInfo entity, ref Guid declensionId, IDbTransaction dbTransaction = null)
        {
            if (declensionId == Guid.Empty) {
                declensionId = Guid.NewGuid();
            }

            if (ExistsById(declensionId, dbTransaction)) {
                Update(entity, ref declensionId, dbTransaction);
            } else {
                Insert(entity, ref declensionId, dbTransaction);
            }

        }

        public bool ExistsById(Guid declensionId, IDbTransaction dbTransaction = null)
        {

            using (var cmd = _conn.CreateCommand()) {

                if (dbTransaction != null) cmd.Transaction = dbTransaction;

                cmd.CommandText = isPG ? SELECT_FIRST_QUERY_PG : SELECT_FIRST_QUERY_MSA;

                cmd.AddParameterWithValue("@declension_id", DbType.Guid, declensionId, _dbParamExtension);

                // ExecuteScalar returns null only when no row matches. A matched row whose first
                // column is DBNull still counts as existing, since DBNull.Value is not null.
                return cmd.ExecuteScalar() != null;
            }


        }

        public void Insert(DeclensionFIOInfo entity, ref Guid declensionId, IDbTransaction dbTransaction = null)
        {
            
            // Generating the id here lets Insert be called directly with Guid.Empty. The new value
            // is written back to the caller through ref.
            if (declensionId == Guid.Empty) {
                declensionId = Guid.NewGuid();
            }

            try {

                // The whole entity becomes one JSON string; none of its parts go into separate
                // columns.
                string jsonStr   = JsonConvert.SerializeObject(entity);

                using (var cmd = _conn.CreateCommand()) {

                    if (dbTransaction != null) cmd.Transaction = dbTransaction;

                    cmd.CommandText = ADD_QUERY;

                    cmd.AddParameterWithValue("@declension_id", DbType.Guid, declensionId, 
                        _dbParamExtension);

                    cmd.AddParameterWithValue("@json", DbType.String, jsonStr, _dbParamExtension);

                    cmd.ExecuteNonQuery();

                }

            }
            catch (Exception ex) {
                // Any failure, including serialization, is logged and then rethrown wrapped, with
                // the original exception kept as the inner exception.
                _log.Error("Ошибка при попытке добавить запись таблицу NameDeclension.", ex);
                throw new FIODeclensionDAOException("Ошибка при попытке добавить запись таблицу NameDeclension.", ex);
            }
        }

        public void Update(DeclensionFIOInfo entity, ref Guid declensionId, IDbTransaction dbTransaction = null)
        {
            // A newly generated id cannot match an existing row, so the UPDATE then changes
            // nothing. The affected-row count from ExecuteNonQuery is not checked, so no error is
            // raised.
            if (declensionId == Guid.Empty)
            {
                declensionId = Guid.NewGuid();
            }

            try
            {

                string jsonStr = JsonConvert.SerializeObject(entity);

                using (var cmd = _conn.CreateCommand())
                {

                    if (dbTransaction != null) cmd.Transaction = dbTransaction;

                    cmd.CommandText = UPDATE_QUERY;

                    cmd.AddParameterWithValue("@json", DbType.String, jsonStr,
                        _dbParamExtension);

                    cmd.AddParameterWithValue("@declension_id", DbType.Guid, declensionId, _dbParamExtension);

                    cmd.ExecuteNonQuery();

                }

            }
            catch (Exception ex)
            {
                _log.Error($"Ошибка при попытке обновить запись с идентификатором {declensionId.ToString()} в таблице NameDeclension.", ex);
                throw new FIODeclensionDAOException($"Ошибка при попытке обновить запись с идентификатором {declensionId.ToString()} в таблице NameDeclension.", ex);
            }
        }

        public DeclensionFIOInfo GetById(Guid declensionId, System.Data.IDbTransaction tr = null)
        {

            try
            {
                using (var cmd = _conn.CreateCommand())
                {

                    cmd.CommandText = isPG ? SELECT_FIRST_QUERY_PG : SELECT_FIRST_QUERY_MSA;

                    cmd.Transaction = tr;

                    cmd.AddParameterWithValue("@declension_id", DbType.Guid, declensionId, _dbParamExtension);

                    using (var reader = cmd.ExecuteReader())
                    {

                        // A missing row yields null here, while a row with NULL or empty json
                        // below yields an empty DeclensionFIOInfo.
                        if (!reader.Read()) {
                            return null;
                        }

                        DeclensionFIOInfo result = null;

                        // Ordinal 1 is taken as the json column, so this relies on the table's
                        // column order under SELECT *, matching the (declension_id, json) order
                        // used by the insert.
                        if(reader.IsDBNull(1)) {
                            result = new DeclensionFIOInfo();
                        }
                        else {
                            string jsonStr = reader.GetString(1);

                            if (string.IsNullOrEmpty(jsonStr)) {
                                result = new DeclensionFIOInfo();
                            }
                            else {
                                result = JsonConvert.DeserializeObject<DeclensionFIOInfo>(jsonStr);
                            }

                        }

                        return result;
                    }
                }

            }
            catch (Exception ex)
            {
                _log.Error($"Ошибка при попытке получить запись с идентификатором {declensionId.ToString()} в таблице NameDeclension.", ex);
                throw new FIODeclensionDAOException($"Ошибка при попытке получить запись с идентификатором {declensionId.ToString()} в таблице NameDeclension.", ex);
            }
        }
    }
}
