/*
 * Marks the ownership type as "-1" inside the stored JSON of custom ItemList rows that belong to
 * personal-property groups, all within the caller's transaction. Update first stores the
 * connection and transaction in fields, which every other method relies on. It then loads every
 * matching row into memory with GetUpdateData, so the reader is closed before any UPDATE runs on
 * the same connection. Each row whose JSON has an "ownership_type" key is then reserialized and
 * written back by item_id.
 */
using System;
using System.Collections.Generic;
using System.Data;

using log4net;

using Newtonsoft.Json;

namespace OBVEVO.DBUpdate.ItemList
{
    public class ItemListTo3260
    {
        /// <summary>
        /// One ItemList row. ItemArray deserializes json on first access and caches the dictionary,
        /// so changes made to it are kept and later serialized back into json. Assigning json
        /// afterwards does not refresh the cache.
        /// </summary>
        private class UpdateData
        {
            #region Properties

            public Guid Id;

            public string json;

            private Dictionary<string, object> itemArray;
            public Dictionary<string, object> ItemArray
            {
                get
                {
                    if (itemArray is null)
                    {
                        // Empty json gives an empty dictionary, so rows whose JSON is missing
                        // never contain the key and are left untouched.
                        itemArray = string.IsNullOrEmpty(json) ?
                            new Dictionary<string, object>() :
                            JsonConvert.DeserializeObject<Dictionary<string, object>>(json);
                    }

                    return itemArray;
                }
            }

            #endregion
        }

        #region Fields

        /// <summary>
        /// Логгер
        /// </summary>
        private static ILog Ilog = LogManager.GetLogger(typeof(ItemListTo3260));

        /// <summary>
        /// Connection and transaction are set by Update before any query runs.
        /// </summary>
        private IDbConnection connection;
        private IDbTransaction transaction;
        private List<UpdateData> updateData;

        #endregion

        #region Public and protected method

        /// <summary>
        /// Выполнить обновление
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="updateTrans"></param>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            Ilog.Info("Начало обновления данных конкурсной массы 3.250.1--3.260");

            this.connection = connection;
            this.transaction = updateTrans;

            updateData = GetUpdateData();

            UpdateJSON();

            Ilog.Info("Завершили обновление данных конкурсной массы");
        }

        #endregion

        #region Private methods

        private void UpdateJSON()
        {
            try
            {
                foreach (var item in updateData)
                {
                    // Rows without the key are not rewritten at all, which keeps the number of
                    // UPDATE statements to the rows that actually change.
                    if (item.ItemArray.ContainsKey("ownership_type"))
                    {
                        item.ItemArray["ownership_type"] = "-1";
                        // The whole dictionary is reserialized, so other keys are kept; for
                        // example {"ownership_type":"2","name":"x"} is written back with
                        // "ownership_type":"-1" and "name":"x" unchanged.
                        item.json = JsonConvert.SerializeObject(item.ItemArray);
                        UpdateJSON(item);
                    }
                }
            }
            catch (Exception ex)
            {
                // The first failure stops the loop; rows already updated stay pending in the
                // caller's transaction, and any exception, including DBUpdateException from the
                // single-row overload, is wrapped here.
                throw new Exception("Ошибка при обновлении данных конкурсной массы до версии 3.26", ex);
            }
        }

        private void UpdateJSON(UpdateData data)
        {
            try
            {
                using (var command = CreateUpdateJsonCommand(data))
                {
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при обновлении конкурсной массы", ex);
            }
        }

        #endregion

        #region Private methods

        private List<UpdateData> GetUpdateData()
        {
            var updateValues = new List<UpdateData>();
            // Only items flagged as custom whose group is marked as a personal-property group are
            // selected.
            string query = @"SELECT IL.item_id, IL.json 
FROM ItemList AS IL 
LEFT JOIN ItemGroup AS IG ON IG.group_id = IL.group_id 
WHERE iscustom = True AND is_personal_property_group = True";

            try
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = query;
                    command.Transaction = transaction;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var updateValue = new UpdateData();
                            // The cast requires item_id to come back as a Guid; any other type
                            // throws and is wrapped below.
                            updateValue.Id = (Guid)reader[0];
                            // A DBNull json becomes an empty string, which ItemArray then treats
                            // as an empty dictionary.
                            updateValue.json = reader[1] is DBNull ?
                                string.Empty :
                                (string)reader[1]; // JSON

                            updateValues.Add(updateValue);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при получении конкрусной массы", ex);
            }

            return updateValues;
        }

        private IDbCommand CreateUpdateJsonCommand(UpdateData data)
        {
            IDbCommand command = connection.CreateCommand();
            command.CommandText = "UPDATE ItemList SET json = @json WHERE item_id = @item_id";

            AddParameter(command, "@json", DbType.String, data.json);
            AddParameter(command, "@item_id", DbType.Guid, data.Id);

            // The command must join the caller's transaction so the rewrite commits or rolls back
            // with the rest of the update.
            command.Transaction = transaction;

            return command;
        }

        /// <summary>
        /// Adds a typed parameter, so the JSON text and id are bound as values rather than spliced
        /// into the SQL.
        /// </summary>
        private void AddParameter(IDbCommand command, string name, DbType type, object value)
        {
            IDbDataParameter parameter = command.CreateParameter();
            parameter.ParameterName = name;
            parameter.DbType = type;
            parameter.Value = value;
            command.Parameters.Add(parameter);
        }

        #endregion
    }
}
