using System;
using System.Data;
using log4net;
using Newtonsoft.Json.Linq;
using OBVEVO.Data;
using OBVEVO.Data.BO;

namespace OBVEVO.DBUpdate.MettingUpdate
{
    /// <summary>
    /// Update step to 5.100 of the meetings (Assembly): a meeting whose absentee flag (is_absentee)
    /// is still empty gets it from the kind of meeting its JSON holds ("видСобрания"), by the rule
    /// the meeting form saves with (AssemblyController): creditors', committee, farm and SRO
    /// meetings held "заочное" or "электронное" are absentee, every other meeting is not.
    /// </summary>
    public static class AssemblyTo5100
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(AssemblyTo5100));

        public static void UpdateAssemblyTo5100(Version version, IDbConnection connection, IDbTransaction transaction)
        {
            if (!(version.Major == 5 && version.Minor == 100 && version.Build < 0))
                return;
            log.InfoFormat("Start update assemblies {0}", "5.000 -- 5.100");
            try
            {
                DataTable assemblies = StepCommands.Select(connection, transaction,
                    "SELECT assembly_id, type, json FROM Assembly WHERE is_absentee IS NULL");
                foreach (DataRow assembly in assemblies.Rows)
                {
                    string kind = null;
                    if (!assembly.IsNull("json") && assembly["json"].ToString().Trim().Length > 0)
                        kind = (string)JObject.Parse(assembly["json"].ToString())["видСобрания"];
                    var type = assembly.IsNull("type") ? (AssemblyType?)null : (AssemblyType)Convert.ToInt32(assembly["type"]);
                    bool absentee = (type == AssemblyType.Creditors || type == AssemblyType.Committee || type == AssemblyType.FarmAssembly || type == AssemblyType.SroAssembly)
                        && (kind == "заочное" || kind == "электронное");
                    StepCommands.Execute(connection, transaction, "UPDATE Assembly SET is_absentee = @is_absentee WHERE assembly_id = @assembly_id",
                        "@is_absentee", absentee, "@assembly_id", assembly["assembly_id"]);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении собраний кредиторов", ex);
            }
        }
    }
}
