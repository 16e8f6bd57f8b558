using System;
using System.Data;
using GARTARO.Debtor.Main.DebtorFamily.Data;
using GARTARO.Debtor.Main.DebtorFamily.Helpers;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OBVEVO.Data;
using OBVEVO.Domain.DebtorFamily;

namespace OBVEVO.DBUpdate.DebtorFamily
{
    /// <summary>
    /// Update step to 6.300 of the citizen debtors' data: the spouses, until then the "spouses"
    /// list of Deptor.json, become rows of debtors_family (SpouseAdapter maps them as the debtor's
    /// card does), and leave the JSON; the dependents' living-wage type and age notification, until
    /// then words, become the numbers of 6.300 (the same recoding as the import of an older
    /// procedure, 104 ImportConverterDebtorFamilyTo6300).
    /// </summary>
    public static class MoveDebtorJsonToDebtorFamilyTo6300
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(MoveDebtorJsonToDebtorFamilyTo6300));

        public static void RunUpdate(Version version, IDbConnection connection, IDbTransaction transaction, Action<string> reportMessage)
        {
            if (!(version.Major == 6 && version.Minor == 300 && version.Build < 0))
                return;
            reportMessage?.Invoke("Перенос сведений о супругах должников");
            log.InfoFormat("Start update debtor family {0}", "6.200 -- 6.300");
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
                    bool changed = RecodeDependents(json);
                    if (json["spouses"] is JArray spouses)
                    {
                        var adapter = new SpouseAdapter(debtorId);
                        foreach (JObject spouse in spouses.Children<JObject>())
                            DebtorFamilyRows.Insert(connection, transaction, adapter.MapFromSpouse(spouse.ToObject<Domain.DebtorFamily.Spouse.Spouse>()));
                    }
                    if (json.Remove("spouses"))
                        changed = true;
                    if (changed)
                        StepCommands.Execute(connection, transaction, "UPDATE Deptor SET json = @json WHERE deptor_id = @deptor_id",
                            "@json", json.ToString(Formatting.None), "@deptor_id", debtorId);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при переносе сведений о супругах должников", ex);
            }
        }

        /// <summary>The words of the dependents' livingWageType and notificationReachAge as numbers; true when one changed.</summary>
        private static bool RecodeDependents(JObject json)
        {
            bool changed = false;
            if (!(json["dependents"] is JArray dependents))
                return false;
            foreach (JObject dependent in dependents.Children<JObject>())
            {
                changed |= Recode(dependent, "livingWageType", "полный", "половина", "не_выплачивается");
                changed |= Recode(dependent, "notificationReachAge", "noNotify", "age18", "age23");
            }
            return changed;
        }

        private static bool Recode(JObject item, string property, params string[] words)
        {
            if (item[property]?.Type != JTokenType.String)
                return false;
            int index = Array.IndexOf(words, (string)item[property]);
            if (index < 0)
                return false;
            item[property] = index;
            return true;
        }
    }

    /// <summary>Adds a relative of a debtor as a row of debtors_family, its columns as DebtorFamilyDAO writes them.</summary>
    internal static class DebtorFamilyRows
    {
        public static void Insert(IDbConnection connection, IDbTransaction transaction, DebtorFamilyModel member)
        {
            if (member.Id == Guid.Empty)
                member.Id = Guid.NewGuid();
            StepCommands.Execute(connection, transaction, "INSERT INTO debtors_family (id, debtor_id) VALUES (@id, @debtor_id)",
                "@id", member.Id, "@debtor_id", member.DebtorId);
            new DebtorFamilyDAO(connection).Update(member.Id, member, transaction);
        }
    }
}
