/*
 * Adds a show_description flag, set to false when absent, to each entry of Data.AccountsReceivable
 * in every PersonalItem row whose JSON parses. UpdateItemData reads the rows with Newtonsoft.Json
 * and queues the rebuilt JSON. Only after the reader is disposed does it write each row back
 * through Update, which binds typed parameters through AddParameter. Every read and write runs in
 * the caller's transaction, so committing or rolling back is left to the caller.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.Script.Serialization;
using log4net;
using Newtonsoft.Json;


namespace OBVEVO.DBUpdate.JsonUpdate
{
    public class JsonUpdate31803To3190
    {
        private readonly ILog logger_ = LogManager.GetLogger(typeof (JsonUpdate31803To3190));

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            logger_.InfoFormat("Start update json verson {0}", "3.180 -- 3.190");
            UpdateItemData(connection, updateTrans);
        }

        private void UpdateItemData(IDbConnection connection, IDbTransaction tr)
        {
            // Results are collected first and written only after the reader closes, because most
            // ADO.NET providers refuse a second command on a connection that still has an open
            // reader.
            var toUpdate = new List<object>();
            using (var command = connection.CreateCommand())
            {
                command.CommandText = "SELECT * FROM PersonalItem";
                command.Transaction = tr;
                using (var reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var jsonString = reader["json"].ToString();
                        var json = JsonConvert.DeserializeObject<Dictionary<string, object>>(jsonString);
                        if (json != null)
                        {
                            // The first pass turns the nested Data value into a JSON object, and
                            // ToString re-serialises it so it can be parsed again as a plain
                            // dictionary. A row with no Data key throws KeyNotFoundException.
                            var data = JsonConvert.DeserializeObject<Dictionary<string, object>>(json["Data"].ToString());
                            if (data != null)
                            {
                                var accountReceivable = JsonConvert.DeserializeObject<List<Dictionary<string, object>>>(data["AccountsReceivable"].ToString());
                                foreach (var m in accountReceivable)
                                {
                                    if (!m.ContainsKey("show_description"))
                                    {
                                        // Values that already exist are kept. For example
                                        // [{"a":1},{"show_description":true}] becomes
                                        // [{"a":1,"show_description":false},{"show_description":true}].
                                        m.Add("show_description", false);
                                    }
                                }
                                data["AccountsReceivable"] = accountReceivable;
                                json["Data"] = data;
                                // The row id travels inside the queued dictionary so it stays
                                // paired with its JSON. It is removed again before serialisation,
                                // so it is never stored in the column.
                                json.Add("item_id", reader["item_id"]);
                                toUpdate.Add(json);
                            }
                        }
                    }
                }
            }

            foreach (IDictionary<string, object> item in toUpdate)
            {
                object itemId = item["item_id"];
                item.Remove("item_id");
                // The id is taken from its text form, and the Guid constructor throws on text that
                // is not a GUID.
                Update(new Guid(itemId.ToString()), JsonConvert.SerializeObject(item), connection, tr);
            }
        }

        private void Update(Guid itemId, string jsonData, IDbConnection connection, IDbTransaction updateTran)
        {
            const string sql = "UPDATE PersonalItem SET json = @json WHERE item_id = @item_id";
            IDbCommand command = connection.CreateCommand();
            command.CommandText = sql;
            command.Transaction = updateTran;
            AddParameter(command, "@json", DbType.String, jsonData);
            AddParameter(command, "@item_id", DbType.Guid, itemId);
            command.ExecuteNonQuery();
        }

        /// <summary>
        /// The DbType is set explicitly, so the provider does not infer the parameter type from the
        /// value.
        /// </summary>
        private void AddParameter(IDbCommand command, string name, DbType type, object value)
        {
            IDataParameter pm = command.CreateParameter();
            pm.ParameterName = name;
            pm.DbType = type;
            pm.Value = value;
            command.Parameters.Add(pm);
        }

    }
}
