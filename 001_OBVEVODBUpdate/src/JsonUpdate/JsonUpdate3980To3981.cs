/*
 * Adds a group_id to each NewGroup item that lacks one in every PersonalItem JSON, taking the id
 * of the single account category of type "G". If there are zero such categories, or more than one,
 * it logs the count and changes nothing. An item therefore only receives an id when exactly one
 * candidate exists. Rows are loaded into a DataTable and written one at a time without a
 * transaction. An exception leaves the rows already written in place and is rethrown wrapped.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.Script.Serialization;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;

namespace OBVEVO.DBUpdate.JsonUpdate
{
    public class JsonUpdate3980To3981
    {
        private readonly ILog logger_ = LogManager.GetLogger(typeof(JsonUpdate3980To3981));
        private readonly JavaScriptSerializer jsonSerializer_ = new JavaScriptSerializer();

        public void Update(IDbConnection connection)
        {
            logger_.InfoFormat("Start update json verson {0}", "3.98.0 -- 3.98.1");
            UpdateAssemblyData(connection);
        }

        private void UpdateAssemblyData(IDbConnection connection)
        {
            AccountDS dsGroup = AccountCategoryBO.GetByType("G");
            // The pass goes ahead only when exactly one "G" category exists.
            if (dsGroup.AccountCategory.Count == 0 || dsGroup.AccountCategory.Count > 1)
            {
                logger_.InfoFormat("Новых групп имущества гражданина: {0}. Данные имущества гражданина не обновлены", dsGroup.AccountCategory.Count.ToString());
                return;
            }

            using (var command = connection.CreateCommand())
            {
                command.CommandText = "SELECT * FROM PersonalItem";
                var rows = new DataTable();
                using (var read = command.ExecuteReader())
                    rows.Load(read);
                using (var reader = rows.CreateDataReader())
                {
                    try
                    {
                        while (reader.Read())
                        {
                            var json =
                            (IDictionary<string, object>)jsonSerializer_.DeserializeObject(reader["json"].ToString());
                            var data = ((IDictionary<string, object>)json["Data"]);
                            var groups = data["NewGroup"];
                            foreach (var newGroup in (IList<object>)groups)
                            {
                                var item = (IDictionary<string, object>)newGroup;
                                // Items that already have a group_id keep it.
                                if (!item.ContainsKey("group_id")) item.Add("group_id", dsGroup.AccountCategory[0].category_id.ToString());
                            }
                            // Every row is written back, even when none of its items changed.
                            Update(new Guid(reader["item_id"].ToString()), jsonSerializer_.Serialize(json), connection);
                        }
                    }
                    catch (Exception ex)
                    {
                        throw new Exception("Ошибка при обновлении имущества гражданина", ex);
                    }
                    
                }
            }
        }

        /// <summary>
        /// Each UPDATE commits on its own. A failure is wrapped and passes up through the loop's
        /// catch.
        /// </summary>
        private static void Update(Guid itemId, string jsonData, IDbConnection connection)
        {
            const string UPDATE_SQL =
                "UPDATE PersonalItem SET json = @json WHERE item_id = @item_id";
            try
            {
                IDbCommand command = connection.CreateCommand();

                command.CommandText = UPDATE_SQL;
                command.AddWithValue("@json", jsonData);
                command.AddWithValue("@item_id", itemId);
                command.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении json в имуществе гражданина", ex);
            }

        }
    }
}
