using System;
using System.Data;
using GARTARO.Debtor.Main.DebtorFamily.Helpers;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.DebtorFamily
{
    /// <summary>
    /// Update step to 6.400 of the citizen debtors' data: the dependents and the heirs, until then
    /// the "dependents" and "heirs" lists of Deptor.json, become rows of debtors_family
    /// (DependentAdapter and HeirAdapter map them as the debtor's card does) and leave the JSON.
    /// </summary>
    public static class MoveDependentsHeirsToDebtorFamilyTo6400
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(MoveDependentsHeirsToDebtorFamilyTo6400));

        public static void RunUpdate(Version version, IDbConnection connection, IDbTransaction transaction)
        {
            if (!(version.Major == 6 && version.Minor == 400 && version.Build < 0))
                return;
            log.InfoFormat("Start update debtor family {0}", "6.300 -- 6.400");
            try
            {
                DataTable debtors = StepCommands.Select(connection, transaction,
                    "SELECT deptor_id, json FROM Deptor WHERE json IS NOT NULL");
                foreach (DataRow debtor in debtors.Rows)
                {
                    string text = debtor["json"].ToString().Trim();
                    if (text.Length == 0)
                        continue;
                    var json = JObject.Parse(text);
                    var debtorId = (Guid)debtor["deptor_id"];
                    if (json["dependents"] is JArray dependents)
                    {
                        var adapter = new DependentAdapter(debtorId);
                        foreach (JObject item in dependents.Children<JObject>())
                        {
                            var dependent = item.ToObject<Domain.DebtorFamily.Dependent.Dependent>();
                            if (dependent.Id == Guid.Empty)
                                dependent.Id = Guid.NewGuid();
                            DebtorFamilyRows.Insert(connection, transaction, adapter.MapFromDependent(dependent));
                        }
                    }
                    if (json["heirs"] is JArray heirs)
                    {
                        var adapter = new HeirAdapter(debtorId);
                        foreach (JObject item in heirs.Children<JObject>())
                        {
                            var heir = item.ToObject<Domain.DebtorFamily.Heirs.DebtorHeir>();
                            if (string.IsNullOrEmpty(heir.Id))
                                heir.Id = Guid.NewGuid().ToString();
                            DebtorFamilyRows.Insert(connection, transaction, adapter.MapFromHeir(heir));
                        }
                    }
                    if (json.Remove("dependents") | json.Remove("heirs"))
                        StepCommands.Execute(connection, transaction, "UPDATE Deptor SET json = @json WHERE deptor_id = @deptor_id",
                            "@json", json.ToString(Formatting.None), "@deptor_id", debtorId);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при переносе сведений об иждивенцах и наследниках должников", ex);
            }
        }
    }
}
