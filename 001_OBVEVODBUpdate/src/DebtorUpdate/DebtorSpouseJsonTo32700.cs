using System;
using System.Data;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.DebtorUpdate
{
    /// <summary>
    /// Update step to 3.270 of the citizen debtors' data (Deptor.json): each spouse of the
    /// "spouses" list moves to the layout of 3.270. The address, until then one line of text,
    /// becomes the address object (postIndex, region, city, aaddress, regionCode, fullAddress)
    /// with that text as its street part and full address, and a spouse without an id gets one,
    /// by which the requests about spouses find it. Spouses already in the new layout and debtors
    /// without spouses are left as they are.
    /// </summary>
    public class DebtorSpouseJsonTo32700
    {
        private readonly ILog log = LogManager.GetLogger(typeof(DebtorSpouseJsonTo32700));

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update debtor spouses json {0}", "3.260 -- 3.270");
            try
            {
                DataTable debtors = StepCommands.Select(connection, updateTrans,
                    "SELECT deptor_id, json FROM Deptor WHERE category = @category AND json IS NOT NULL", "@category", "Физическое лицо");
                foreach (DataRow debtor in debtors.Rows)
                {
                    string json = ConvertSpouses(debtor["json"].ToString());
                    if (json != null)
                        StepCommands.Execute(connection, updateTrans, "UPDATE Deptor SET json = @json WHERE deptor_id = @deptor_id",
                            "@json", json, "@deptor_id", debtor["deptor_id"]);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении сведений о супругах должников", ex);
            }
        }

        /// <summary>The debtor's data with its spouses converted, or null when nothing changes.</summary>
        private static string ConvertSpouses(string json)
        {
            var data = JToken.Parse(json) as JObject;
            var spouses = data?["spouses"] as JArray;
            if (spouses == null)
                return null;
            bool changed = false;
            foreach (JObject spouse in spouses.Children<JObject>())
            {
                JToken address = spouse["address"];
                if (address == null || address.Type == JTokenType.String || address.Type == JTokenType.Null)
                {
                    string text = address?.Type == JTokenType.String ? (string)address : string.Empty;
                    spouse["address"] = new JObject
                    {
                        ["postIndex"] = string.Empty,
                        ["region"] = string.Empty,
                        ["city"] = string.Empty,
                        ["aaddress"] = text,
                        ["regionCode"] = null,
                        ["fullAddress"] = text
                    };
                    changed = true;
                }
                if (string.IsNullOrEmpty((string)spouse["id"]))
                {
                    spouse["id"] = Guid.NewGuid().ToString();
                    changed = true;
                }
            }
            return changed ? data.ToString(Formatting.None) : null;
        }
    }
}
