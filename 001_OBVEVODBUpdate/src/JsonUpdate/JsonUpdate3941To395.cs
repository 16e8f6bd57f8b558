/*
 * Rebuilds each PersonalItem JSON on top of the NEW_DATA template, which carries a
 * ListOfGroupNames list of eight groups indexed 0 to 7. For each row, UpdateItemData parses a new
 * copy of the template, and UpdateData moves ten group values from the row's old Data object into
 * it. The result is queued with the row id. The queued writes run through Update after the reader
 * closes, and no transaction is set on them. Any other top-level keys or Data keys in the old JSON
 * are left out of the rebuilt document, and the row's ListOfGroupNames becomes the template's.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.Script.Serialization;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using log4net;


namespace OBVEVO.DBUpdate.JsonUpdate
{
    public class JsonUpdate3941To395
    {
        private readonly ILog logger_ = LogManager.GetLogger(typeof(JsonUpdate3941To395));
        private readonly JavaScriptSerializer jsonSerializer_ = new JavaScriptSerializer();

        /// <summary>
        /// This is the full target shape: every group key has an empty collection, and the fixed
        /// group-name list is indexed 0 to 7.
        /// </summary>
        private const string NEW_DATA = @"{""Data"": {""Mortgagee"": [],""Immovable"": {""Land"": [],""Home"": [],""Apartments"": [],""Garages"": [],""Other"": []},""Movable"": {""Cars"": [],""Lorries"": [], ""Moto"": [],""Agricultural"": [],""Water"": [],""Air"": [],""Other"": []}, ""Accounts"": {""Account"": [],""Cash"": []},""Shares"": [],""OtherSecurities"": [], ""Cash"": {""Jewelry"": [], ""Art"": [],""Professional"": [],""Other"": []},""AccountsReceivable"": [],""MeansOfIndividualization"": [],""NewGroup"": [],""ListOfGroupNames"": [{""name"": ""Недвижимое имущество"",""index"": 0}, {""name"": ""Движимое имущество"",""index"": 1},{""name"": ""Денежные средства"",""index"": 2}, {""name"": ""Акции и иное участие в коммерческих организациях"",""index"": 3},{""name"": ""Иные ценные бумаги"", ""index"": 4},{""name"": ""Ценное имущество"",""index"": 5},{""name"": ""Дебиторская задолженность"",""index"": 6},{""name"": ""Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации"",""index"": 7}]}}";

        public void Update(IDbConnection connection)
        {
            logger_.InfoFormat("Start update json verson {0}", "3.94.1 -- 3.95");
            UpdateItemData(connection);
            logger_.InfoFormat("Start update commitment list");
        }

        private void UpdateItemData(IDbConnection connection)
        {
            using (var command = connection.CreateCommand())
            {
                command.CommandText = "SELECT * FROM PersonalItem";
                var updates = new List<KeyValuePair<Guid, string>>();
                using (var reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // The template is parsed again for each row, so the rows never share the
                        // same mutable dictionaries.
                        var newDataDs = (IDictionary<string, object>)jsonSerializer_.DeserializeObject(NEW_DATA);

                        newDataDs["Data"] = UpdateData((IDictionary<string, object>)newDataDs["Data"],
                            (IDictionary<string, object>)jsonSerializer_.DeserializeObject(reader["json"].ToString()), connection);
                        // Serialisation happens while the reader is still open, but the UPDATE
                        // commands are deferred to the loop below.
                        updates.Add(new KeyValuePair<Guid, string>(new Guid(reader["item_id"].ToString()), jsonSerializer_.Serialize(newDataDs)));
                    }
                }
                foreach (var update in updates)
                    Update(update.Key, update.Value, connection);
            }
        }

        /// <summary>
        /// The values are moved over by reference, not copied deeply. If any of the ten keys is
        /// missing from the old Data, KeyNotFoundException stops the whole run, and rows queued so
        /// far are not written.
        /// </summary>
        private IDictionary<string, object> UpdateData(IDictionary<string, object> newData, IDictionary<string, object> existData, IDbConnection connection)
        {
            var existGroup = (IDictionary<string, object>)existData["Data"];

            newData["Mortgagee"] = existGroup["Mortgagee"];
            newData["Immovable"] = existGroup["Immovable"];
            newData["Movable"] = existGroup["Movable"];
            newData["Accounts"] = existGroup["Accounts"];
            newData["Shares"] = existGroup["Shares"];
            newData["OtherSecurities"] = existGroup["OtherSecurities"];
            newData["Cash"] = existGroup["Cash"];
            newData["AccountsReceivable"] = existGroup["AccountsReceivable"];

            newData["MeansOfIndividualization"] = existGroup["MeansOfIndividualization"];
            newData["NewGroup"] = existGroup["NewGroup"];

            return newData;
        }

        /// <summary>
        /// This runs without a transaction, so each row is committed or failed on its own.
        /// </summary>
        private static void Update(Guid itemId, string jsonData, IDbConnection connection)
        {
            const string sql = "UPDATE PersonalItem SET json = @json WHERE item_id = @item_id";
            IDbCommand command = connection.CreateCommand();
            command.CommandText = sql;
            command.AddWithValue("@json", jsonData);
            command.AddWithValue("@item_id", itemId);
            command.ExecuteNonQuery();

        }
    }
}
