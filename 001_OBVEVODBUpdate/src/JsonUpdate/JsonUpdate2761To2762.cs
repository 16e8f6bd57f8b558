/*
 * Rewrites the json column of every PersonalItem row into the layout of a fixed template and sets
 * object_is_sale on each asset from its sale fields. UpdateJson loads all rows into memory. For
 * each row it deserializes the template, passes the template's Data section and the stored
 * document to ConvertJson, serializes the result and writes it back through the static Update.
 * ConvertJson copies each asset list from the stored document into the matching slot of the
 * template, passing lists through ConvertObjIsSaleU or ConvertObjIsSaleKdz, which set the flag in
 * place. Rows are written one at a time with no transaction, so an exception partway leaves the
 * earlier rows already rewritten.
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
    public class JsonUpdate2761To2762
    {
        private readonly ILog _logger = LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// ConvertJson overwrites every category and sub-list in this template, so the items in its
        /// lists never reach the database. Any key in the stored document outside this structure is
        /// dropped.
        /// </summary>
        private const string _EMPTY_JSON_ =
            "{\"Data\":{\"Mortgagee\":[],\"Immovable\":{\"Land\":[{\"group\":\"0\",\"type\":\"0\",\"ownership_type\":\"0\",\"address\":{\"Country\":null,\"Region\":null,\"Area\":null,\"City\":null,\"Town\":null,\"text\":\"\",\"Street\":null,\"HouseNumber\":\"\",\"KorpusNumber\":\"\",\"FlatNumber\":\"\"},\"name\":\"Земельный участок\",\"description\":\"\",\"category\":\"\",\"kadastr_number\":\"\",\"allowed_use\":\"\",\"object_not_in_KM\":false,\"object_sale_data_dogovor\":\"01.03.2017\",\"object_sale_number_dogovor\":\"233\",\"object_sale_value\":\"4444\",\"ownership\":\"\",\"area\":\"\",\"cost\":\"\",\"cost_FU\":\"\",\"cost_appraiser\":\"\",\"purchase_name\":\"\",\"purchase_date\":\"\",\"purchase_number\":\"\",\"mortgageeId\":null,\"count_floor\":\"\",\"floor\":\"\",\"object_not_sale\":false,\"object_is_sale\":true,\"report_string\":\"Земельный участок\",\"inventory_report\":\"Земельный участок\",\"vid\":\"Индивидуальная\"}],\"Home\":[],\"Apartments\":[],\"Garages\":[],\"Other\":[]},\"Movable\":{\"Cars\":[{\"group\":\"1\",\"type\":\"0\",\"ownership_type\":\"0\",\"address\":{\"Country\":null,\"Region\":null,\"Area\":null,\"City\":null,\"Town\":null,\"text\":\"\",\"Street\":null,\"HouseNumber\":\"\",\"KorpusNumber\":\"\",\"FlatNumber\":\"\"},\"name\":\"Легковой автомобиль\",\"model\":\"\",\"marka\":\"\",\"year\":\"\",\"description\":\"\",\"ownership\":\"\",\"identification_number\":\"\",\"cost\":\"\",\"mortgageeId\":null,\"cost_FU\":\"\",\"cost_appraiser\":\"\",\"color\":\"\",\"pts\":\"\",\"gos_number\":\"\",\"country\":\"\",\"model_engine\":\"\",\"type_engine\":\"\",\"engine_number\":\"\",\"power_engine\":\"\",\"volume_engine\":\"\",\"chassis_number\":\"\",\"body_number\":\"\",\"ecological_class\":\"\",\"max_massa\":\"\",\"massa\":\"\",\"organization_manufacturer\":\"\",\"object_sale_data_dogovor\":\"08.03.2017\",\"object_sale_number_dogovor\":\"788\",\"object_sale_value\":\"\",\"object_not_in_KM\":false,\"object_not_sale\":false,\"object_is_sale\":true,\"report_string\":\"Легковой автомобиль\",\"inventory_report\":\"Легковой автомобиль\",\"vid\":\"Индивидуальная\"}],\"Lorries\":[],\"Moto\":[],\"Agricultural\":[],\"Water\":[],\"Air\":[],\"Other\":[]},\"Accounts\":{\"Account\":[],\"Cash\":[]},\"Shares\":[],\"OtherSecurities\":[{\"group\":\"4\",\"type\":\"0\",\"ownership_type\":\"0\",\"address\":{\"Country\":null,\"Region\":null,\"Area\":null,\"City\":null,\"Town\":null,\"text\":\"\",\"Street\":null,\"HouseNumber\":\"\",\"KorpusNumber\":\"\",\"FlatNumber\":\"\"},\"name\":\"Облигации\",\"description\":\"\",\"person_released_security\":\"\",\"nominal\":\"\",\"total\":\"\",\"total_cost\":\"\",\"total_cost_appraiser\":\"\",\"object_sale_date_dogovor\":\"\",\"object_sale_value\":\"\",\"object_sale_number_dogovor\":\"3434343\",\"object_not_in_KM\":false,\"object_not_sale\":false,\"object_is_sale\":true,\"report_string\":\"Облигации\",\"mortgageeId\":null}],\"Cash\":{\"Jewelry\":[],\"Art\":[],\"Professional\":[],\"Other\":[]},\"AccountsReceivable\":[{\"group\":\"6\",\"type\":\"0\",\"ownership_type\":\"0\",\"address\":{\"Country\":null,\"Region\":null,\"Area\":null,\"City\":null,\"Town\":null,\"text\":\"\",\"Street\":null,\"HouseNumber\":\"\",\"KorpusNumber\":\"\",\"FlatNumber\":\"\"},\"name\":\"\",\"cost\":\"\",\"contents_of_obligation\":\"\",\"foundation\":\"\",\"cost_FU\":\"\",\"cost_appraiser\":\"\",\"object_not_in_KM\":false,\"object_not_sale\":false,\"object_is_sale\":true,\"object_sale_date_dogovor\":\"\",\"object_sale_number_dogovor\":\"454545\",\"object_sale_value\":\"544554\",\"description\":\"\",\"mortgageeId\":null,\"report_string\":\"Дебиторская задолженность в размере \"}],\"MeansOfIndividualization\":[],\"NewGroup\":[]}}";

        /// <summary>
        /// DeserializeObject turns JSON objects into string-keyed dictionaries and arrays into
        /// object arrays, which is what the IDictionary and IList casts below rely on.
        /// </summary>
        private readonly JavaScriptSerializer _JsonSerializer =
            new JavaScriptSerializer();

        /// <summary>
        /// Runs the whole conversion on the caller's connection. An exception from any row stops
        /// the loop and propagates to the caller.
        /// </summary>
        public void Update(IDbConnection connection)
        {
            _logger.InfoFormat("Start update json verson {0}", "2.76.1 -- 2.76.2");
            UpdateJson(connection);
            _logger.InfoFormat("Start update commitment list");
        }


        private void UpdateJson(IDbConnection connection)
        {
            using (var selectCommand = connection.CreateCommand())
            {
                // All columns are selected, but only json and item_id are read from each row.
                selectCommand.CommandText = @"SELECT * FROM PersonalItem";               

                // The whole table is held in memory for the run.
                var rows = new DataTable();
                using (var read = selectCommand.ExecuteReader())
                    rows.Load(read);
                using (IDataReader rdr = rows.CreateDataReader())
                {
                    while (rdr.Read())
                    {
                        // The template is deserialized afresh for each row because ConvertJson
                        // writes into the dictionary it receives. A shared copy would carry one
                        // row's lists into the next row.
                        object new_json_object = _EMPTY_JSON_;
                        var new_json = (IDictionary<string, object>) _JsonSerializer.DeserializeObject(
                            new_json_object.ToString());
                        // Only Data comes from ConvertJson; the outer object stays the template's,
                        // so top-level keys of the stored document other than Data are not kept. A
                        // json value that is not an object with a Data object makes the casts
                        // throw.
                        new_json["Data"] = ConvertJson((IDictionary<string, object>) new_json["Data"],
                            (IDictionary<string, object>) _JsonSerializer.DeserializeObject(rdr["json"].ToString()),
                            connection);
                        // The rows were read in full before, so the UPDATE runs with no reader
                        // open on the connection.
                        Update(new Guid(rdr["item_id"].ToString()), _JsonSerializer.Serialize(new_json), connection);
                    }
                }
            }
        }

        /// <summary>
        /// Fills the template's Data dictionary in place from the stored document's Data and
        /// returns it. Immovable and Movable lists go through ConvertObjIsSaleU. Shares,
        /// OtherSecurities, the Cash lists, AccountsReceivable and MeansOfIndividualization go
        /// through ConvertObjIsSaleKdz. Mortgagee, Accounts and NewGroup are copied unchanged.
        /// Every key read here must exist in the stored document, or the dictionary indexer throws
        /// KeyNotFoundException.
        /// </summary>
        private IDictionary<string, object> ConvertJson(IDictionary<string, object> new_json,
            IDictionary<string, object> old_json, IDbConnection connection)
        {
            // Source section: the Data object of the stored document.
            var New_Data = (IDictionary<string, object>) old_json["Data"];
            new_json["Mortgagee"] = New_Data["Mortgagee"];
            // The Immovable dictionary stays the template's and only its five named lists are
            // swapped, so any other key in the stored Immovable is dropped.
            var new_Immovable = (IDictionary<string, object>) new_json["Immovable"];
            var old_Immovable = (IDictionary<string, object>) New_Data["Immovable"];
            new_Immovable["Land"] = ConvertObjIsSaleU(old_Immovable["Land"]);
            new_Immovable["Home"] = ConvertObjIsSaleU(old_Immovable["Home"]);
            new_Immovable["Apartments"] = ConvertObjIsSaleU(old_Immovable["Apartments"]);
            new_Immovable["Garages"] = ConvertObjIsSaleU(old_Immovable["Garages"]);
            new_Immovable["Other"] = ConvertObjIsSaleU(old_Immovable["Other"]);
            // Same for Movable: the template dictionary is kept and its seven lists are replaced
            // from the stored document.
            var newMovable = (IDictionary<string, object>) new_json["Movable"];
            var oldMovable = (IDictionary<string, object>) New_Data["Movable"];
            newMovable["Cars"] = ConvertObjIsSaleU(oldMovable["Cars"]);
            newMovable["Lorries"] = ConvertObjIsSaleU(oldMovable["Lorries"]);
            newMovable["Moto"] = ConvertObjIsSaleU(oldMovable["Moto"]);
            newMovable["Agricultural"] = ConvertObjIsSaleU(oldMovable["Agricultural"]);
            newMovable["Water"] = ConvertObjIsSaleU(oldMovable["Water"]);
            newMovable["Air"] = ConvertObjIsSaleU(oldMovable["Air"]);
            newMovable["Other"] = ConvertObjIsSaleU(oldMovable["Other"]);
            new_json["Accounts"] = New_Data["Accounts"];
            new_json["Shares"] = ConvertObjIsSaleKdz(New_Data["Shares"]);
            new_json["OtherSecurities"] = ConvertObjIsSaleKdz(New_Data["OtherSecurities"]);
            // Cash follows the same pattern with four lists.
            var new_Cash = (IDictionary<string, object>) new_json["Cash"];
            var old_Cash = (IDictionary<string, object>) New_Data["Cash"];
            new_Cash["Jewelry"] = ConvertObjIsSaleKdz(old_Cash["Jewelry"]);
            new_Cash["Art"] = ConvertObjIsSaleKdz(old_Cash["Art"]);
            new_Cash["Professional"] = ConvertObjIsSaleKdz(old_Cash["Professional"]);
            new_Cash["Other"] = ConvertObjIsSaleKdz(old_Cash["Other"]);
            new_json["AccountsReceivable"] = ConvertObjIsSaleKdz(New_Data["AccountsReceivable"]);
            new_json["MeansOfIndividualization"] = ConvertObjIsSaleKdz(New_Data["MeansOfIndividualization"]);
            new_json["NewGroup"] = New_Data["NewGroup"];
            return new_json;
        }

        /// <summary>
        /// Writes one row's json by item_id using parameters. The affected-row count is ignored, so
        /// an item_id matching no row passes silently.
        /// </summary>
        private static void Update(Guid key, string json, IDbConnection connection)
        {
            const string updateSql = "UPDATE PersonalItem SET json = @json WHERE item_id = @item_id";
            var updateCommand = connection.CreateCommand();
            updateCommand.CommandText = updateSql;
            updateCommand.AddWithValue("@json", json);
            updateCommand.AddWithValue("@item_id", key);
            updateCommand.ExecuteNonQuery();
        }

        // Обновление части json     is_sale -> object_is_sale
        private IList<object> ConvertObjIsSaleU(object obj)
        {
            // Returns the same item objects as the input, in the same order. object_is_sale
            // becomes true unless object_sale_data_dogovor, object_sale_number_dogovor and
            // object_sale_value are all null or empty. For example, date empty, number "788" and
            // value empty gives true, while all three empty gives false.
            IList<object> convertedObjList = new List<object>();
            foreach (var objSale in (IList<object>) obj)
            {
                var objSaleItemDictionary = (IDictionary<string, object>) objSale;
                IDictionary<string, object> objSaleNewItemDictionary = new Dictionary<string, object>();
                // After this assignment both names refer to the input item, so the writes below
                // change the stored document's item itself.
                objSaleNewItemDictionary = objSaleItemDictionary;
                // A missing key throws KeyNotFoundException, and a non-string value such as a JSON
                // number throws InvalidCastException. A JSON null casts to a null string and
                // counts as empty.
                if (!(string.IsNullOrEmpty((string) objSaleItemDictionary["object_sale_data_dogovor"]) &&
                      string.IsNullOrEmpty((string) objSaleItemDictionary["object_sale_number_dogovor"])) ||
                    !string.IsNullOrEmpty((string) objSaleItemDictionary["object_sale_value"]))
                {
                    objSaleNewItemDictionary["object_is_sale"] = true;
                }
                else
                {
                    objSaleNewItemDictionary["object_is_sale"] = false;
                }
                // The flag is written whether or not the key existed, so every item leaves with
                // object_is_sale present.
                convertedObjList.Add(objSaleNewItemDictionary);
            }
            return convertedObjList;
        }

        // Обновление части json     is_sale -> object_is_sale, для КДЗ
        private IList<object> ConvertObjIsSaleKdz(object obj)
        {
            // Uses the same rule as ConvertObjIsSaleU, but reads the date from
            // object_sale_date_dogovor instead. For example, number "454545" with value "544554"
            // gives true, while date, number and value all empty gives false.
            IList<object> convertedObjList = new List<object>();
            foreach (var objSale in (IList<object>) obj)
            {
                var objSaleItemDictionary = (IDictionary<string, object>) objSale;
                IDictionary<string, object> objSaleNewItemDictionary = new Dictionary<string, object>();
                objSaleNewItemDictionary = objSaleItemDictionary;
                // The same casts apply here, so a missing key or a non-string value throws.
                if (!(string.IsNullOrEmpty((string) objSaleItemDictionary["object_sale_date_dogovor"]) &&
                      string.IsNullOrEmpty((string) objSaleItemDictionary["object_sale_number_dogovor"])) ||
                    !string.IsNullOrEmpty((string) objSaleItemDictionary["object_sale_value"]))
                {
                    objSaleNewItemDictionary["object_is_sale"] = true;
                }
                else
                {
                    objSaleNewItemDictionary["object_is_sale"] = false;
                }
                convertedObjList.Add(objSaleNewItemDictionary);
            }
            return convertedObjList;
        }
    }
}
