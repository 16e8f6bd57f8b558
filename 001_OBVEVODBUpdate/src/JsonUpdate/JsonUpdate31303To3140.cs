/*
 * Rewrites the json column of every PersonalItem row inside the caller's transaction, changing
 * only the AccountsReceivable list of each document. UpdateJson reads all rows through one data
 * reader, converts each with ConvertJson and buffers the results by item_id. After the reader is
 * closed, it writes each result back with Update. ConvertObjIsSaleI2I2 moves the object_is_sale
 * flag into accounts_receivable_status and then resets the flag. Commit or rollback is left to the
 * caller that owns the transaction.
 */
#region

using System;
using System.Collections.Generic;
using System.Data;
using System.Reflection;
using System.Web.Script.Serialization;
using log4net;
using OBVEVO.Data;

#endregion

namespace OBVEVO.DBUpdate.JsonUpdate
{
    public class JsonUpdate31303To3140
    {
        private readonly ILog _logger = LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Only the outer object of this template survives, because ConvertJson swaps in the stored
        /// document's Data. The items inside never reach the database, and top-level keys of the
        /// stored document other than Data are dropped.
        /// </summary>
        private const string _EMPTY_JSON_ =
            "{\"Data\":{\"Mortgagee\":[],\"Immovable\":{\"Land\":[{\"group\":\"0\",\"type\":\"0\",\"ownership_type\":\"0\",\"address\":{\"Country\":null,\"Region\":null,\"Area\":null,\"City\":null,\"Town\":null,\"text\":\"\",\"Street\":null,\"HouseNumber\":\"\",\"KorpusNumber\":\"\",\"FlatNumber\":\"\"},\"name\":\"Земельный участок\",\"description\":\"\",\"category\":\"\",\"kadastr_number\":\"\",\"allowed_use\":\"\",\"object_not_in_KM\":false,\"object_sale_data_dogovor\":\"01.03.2017\",\"object_sale_number_dogovor\":\"233\",\"object_sale_value\":\"4444\",\"ownership\":\"\",\"area\":\"\",\"cost\":\"\",\"cost_FU\":\"\",\"cost_appraiser\":\"\",\"purchase_name\":\"\",\"purchase_date\":\"\",\"purchase_number\":\"\",\"mortgageeId\":null,\"count_floor\":\"\",\"floor\":\"\",\"object_not_sale\":false,\"object_is_sale\":true,\"report_string\":\"Земельный участок\",\"inventory_report\":\"Земельный участок\",\"vid\":\"Индивидуальная\"}],\"Home\":[],\"Apartments\":[],\"Garages\":[],\"Other\":[]},\"Movable\":{\"Cars\":[{\"group\":\"1\",\"type\":\"0\",\"ownership_type\":\"0\",\"address\":{\"Country\":null,\"Region\":null,\"Area\":null,\"City\":null,\"Town\":null,\"text\":\"\",\"Street\":null,\"HouseNumber\":\"\",\"KorpusNumber\":\"\",\"FlatNumber\":\"\"},\"name\":\"Легковой автомобиль\",\"model\":\"\",\"marka\":\"\",\"year\":\"\",\"description\":\"\",\"ownership\":\"\",\"identification_number\":\"\",\"cost\":\"\",\"mortgageeId\":null,\"cost_FU\":\"\",\"cost_appraiser\":\"\",\"color\":\"\",\"pts\":\"\",\"gos_number\":\"\",\"country\":\"\",\"model_engine\":\"\",\"type_engine\":\"\",\"engine_number\":\"\",\"power_engine\":\"\",\"volume_engine\":\"\",\"chassis_number\":\"\",\"body_number\":\"\",\"ecological_class\":\"\",\"max_massa\":\"\",\"massa\":\"\",\"organization_manufacturer\":\"\",\"object_sale_data_dogovor\":\"08.03.2017\",\"object_sale_number_dogovor\":\"788\",\"object_sale_value\":\"\",\"object_not_in_KM\":false,\"object_not_sale\":false,\"object_is_sale\":true,\"report_string\":\"Легковой автомобиль\",\"inventory_report\":\"Легковой автомобиль\",\"vid\":\"Индивидуальная\"}],\"Lorries\":[],\"Moto\":[],\"Agricultural\":[],\"Water\":[],\"Air\":[],\"Other\":[]},\"Accounts\":{\"Account\":[],\"Cash\":[]},\"Shares\":[],\"OtherSecurities\":[{\"group\":\"4\",\"type\":\"0\",\"ownership_type\":\"0\",\"address\":{\"Country\":null,\"Region\":null,\"Area\":null,\"City\":null,\"Town\":null,\"text\":\"\",\"Street\":null,\"HouseNumber\":\"\",\"KorpusNumber\":\"\",\"FlatNumber\":\"\"},\"name\":\"Облигации\",\"description\":\"\",\"person_released_security\":\"\",\"nominal\":\"\",\"total\":\"\",\"total_cost\":\"\",\"total_cost_appraiser\":\"\",\"object_sale_date_dogovor\":\"\",\"object_sale_value\":\"\",\"object_sale_number_dogovor\":\"3434343\",\"object_not_in_KM\":false,\"object_not_sale\":false,\"object_is_sale\":true,\"report_string\":\"Облигации\",\"mortgageeId\":null}],\"Cash\":{\"Jewelry\":[],\"Art\":[],\"Professional\":[],\"Other\":[]},\"AccountsReceivable\":[{\"group\":\"6\",\"type\":\"0\",\"ownership_type\":\"0\",\"address\":{\"Country\":null,\"Region\":null,\"Area\":null,\"City\":null,\"Town\":null,\"text\":\"\",\"Street\":null,\"HouseNumber\":\"\",\"KorpusNumber\":\"\",\"FlatNumber\":\"\"},\"name\":\"\",\"cost\":\"\",\"contents_of_obligation\":\"\",\"foundation\":\"\",\"cost_FU\":\"\",\"cost_appraiser\":\"\",\"object_not_in_KM\":false,\"object_not_sale\":false,\"object_is_sale\":false,\"accounts_receivable_status\":\"0\",\"object_sale_date_dogovor\":\"\",\"object_sale_number_dogovor\":\"454545\",\"object_sale_value\":\"544554\",\"description\":\"\",\"mortgageeId\":null,\"report_string\":\"Дебиторская задолженность в размере \"}],\"MeansOfIndividualization\":[],\"NewGroup\":[]}}";

        private readonly JavaScriptSerializer _JsonSerializer =
            new JavaScriptSerializer();

        /// <summary>
        /// The transaction is attached to the select and to every update, so all writes here commit
        /// or roll back together under the caller's control.
        /// </summary>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            _logger.InfoFormat("Start update json verson {0}", "3.130.3 -- 3.140");
            UpdateJson(connection, updateTrans);
        }


        private void UpdateJson(IDbConnection connection, IDbTransaction updateTrans)
        {
            using (var selectCommand = connection.CreateCommand())
            {
                selectCommand.CommandText = @"SELECT * FROM PersonalItem";
                selectCommand.Transaction = updateTrans;
                // Converted documents are buffered by item_id. A duplicate item_id makes Add throw
                // ArgumentException before any update has been written.
                var updateCommandParams = new Dictionary<Guid, IDictionary<string, object>>();
                using (IDataReader rdr = selectCommand.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        // A fresh outer dictionary is needed for each row because the buffer keeps
                        // references. Sharing one would make every entry the same object, holding
                        // the last row's Data.
                        object emptyjson = _EMPTY_JSON_;
                        IDictionary<string, object> new_json = (IDictionary<string, object>) _JsonSerializer.DeserializeObject(emptyjson.ToString());
                        // A stored json value that is not an object with a Data object makes the
                        // casts throw.
                        new_json["Data"] = ConvertJson((IDictionary<string, object>) new_json["Data"], (IDictionary<string, object>) _JsonSerializer.DeserializeObject(rdr["json"].ToString()), connection  );
                        updateCommandParams.Add(new Guid(rdr["item_id"].ToString()), new_json);
                    }
                    rdr.Close();
                }
                // Updates start only after the reader block has ended, so no command runs on the
                // connection while the reader is still open.
                foreach (var key in updateCommandParams.Keys)
                {
                    var json = updateCommandParams[key];
                    Update(key, _JsonSerializer.Serialize(json), connection, updateTrans);
                }
            }
        }

        /// <summary>
        /// Ignores the template Data passed in and returns the stored document's own Data
        /// dictionary with only AccountsReceivable replaced. All other sections are kept exactly as
        /// stored. A missing AccountsReceivable key throws KeyNotFoundException.
        /// </summary>
        private IDictionary<string, object> ConvertJson(IDictionary<string, object> new_json,
            IDictionary<string, object> old_json, IDbConnection connection)
        {
            var New_Data = (IDictionary<string, object>) old_json["Data"];
            new_json = New_Data;
            new_json["AccountsReceivable"] = ConvertObjIsSaleI2I2(New_Data["AccountsReceivable"]);
            return new_json;
        }

        /// <summary>
        /// Same write as a plain row update, but enlisted in the caller's transaction. The
        /// affected-row count is ignored.
        /// </summary>
        private static void Update(Guid key, string json, IDbConnection connection, IDbTransaction updateTrans)
        {
            const string updateSql = "UPDATE PersonalItem SET json = @json WHERE item_id = @item_id";
            var updateCommand = connection.CreateCommand();
            updateCommand.CommandText = updateSql;
            updateCommand.Transaction = updateTrans ;
            updateCommand.AddWithValue("@json", json);
            updateCommand.AddWithValue("@item_id", key);
            updateCommand.ExecuteNonQuery();
        }

        /// <summary>
        /// Alters each item in place and returns the items in the same order. object_is_sale true
        /// gives accounts_receivable_status "3", and false gives "0". Every item then gets
        /// object_is_sale false and an empty object_write_off_reason, and any of these keys that
        /// are missing are added.
        /// </summary>
        private IList<object> ConvertObjIsSaleI2I2(object obj)
        {
            IList<object> convertedObjList = new List<object>();
            foreach (var objSale in (IList<object>) obj)
            {
                var objSaleItemDictionary = (IDictionary<string, object>) objSale;
                IDictionary<string, object> objSaleNewItemDictionary = new Dictionary<string, object>();
                objSaleNewItemDictionary = objSaleItemDictionary;
                // The unboxing throws KeyNotFoundException if the key is missing,
                // NullReferenceException on a JSON null, and InvalidCastException on a non-boolean
                // value. Running the conversion twice maps every item to "0", because the first
                // run clears the flag.
                if ((bool) objSaleItemDictionary["object_is_sale"])
                {
                    objSaleNewItemDictionary["accounts_receivable_status"] = "3";
                }
                else
                {
                    objSaleNewItemDictionary["accounts_receivable_status"] = "0";
                }
                objSaleNewItemDictionary["object_is_sale"] = false;
                objSaleNewItemDictionary["object_write_off_reason"] = "";
                convertedObjList.Add(objSaleNewItemDictionary);
            }
            return convertedObjList;
        }

    }
}
