using System;
using System.Data;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.DebtorUpdate
{
    /// <summary>
    /// Update step to 4.200 of the citizen debtors' data (Deptor.json): the dependents kept as a
    /// JSON text of their own (the "dependentsJson" property) join the debtor's JSON as its
    /// "dependents" list, after the dependents already there, each marked a dependent
    /// (isDependent) where it says nothing else. Debtors without that text are left as they are.
    /// </summary>
    public static class DebtorDependentsJsonTo4200
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(DebtorDependentsJsonTo4200));

        public static void UpdateDetorDependentsTo4200(Version version, IDbConnection connection, IDbTransaction transaction)
        {
            if (!(version.Major == 4 && version.Minor == 200 && version.Build < 0))
                return;
            log.InfoFormat("Start update debtor dependents json {0}", "4.100.4 -- 4.200");
            try
            {
                DataTable debtors = StepCommands.Select(connection, transaction,
                    "SELECT deptor_id, json FROM Deptor WHERE json LIKE @property", "@property", "%dependentsJson%");
                foreach (DataRow debtor in debtors.Rows)
                {
                    var json = JObject.Parse(debtor["json"].ToString());
                    JToken text = json["dependentsJson"];
                    if (text == null)
                        continue;
                    var dependents = json["dependents"] as JArray ?? new JArray();
                    if (text.Type == JTokenType.String && !string.IsNullOrWhiteSpace((string)text))
                        foreach (JObject dependent in JArray.Parse((string)text).Children<JObject>())
                        {
                            if (dependent["isDependent"] == null)
                                dependent["isDependent"] = true;
                            dependents.Add(dependent);
                        }
                    json["dependents"] = dependents;
                    json.Remove("dependentsJson");
                    StepCommands.Execute(connection, transaction, "UPDATE Deptor SET json = @json WHERE deptor_id = @deptor_id",
                        "@json", json.ToString(Formatting.None), "@deptor_id", debtor["deptor_id"]);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении сведений об иждивенцах должников", ex);
            }
        }
    }
}
