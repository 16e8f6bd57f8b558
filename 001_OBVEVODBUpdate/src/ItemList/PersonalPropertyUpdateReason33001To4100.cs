using System;
using System.Data;
using log4net;
using Newtonsoft.Json.Linq;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.ItemList
{
    /// <summary>
    /// Update step to 4.100 of the citizen's property (ItemList rows with is_personal): whether an
    /// object is left out of the estate and why, kept in its JSON (isExcluded, reasonForExcluded
    /// of PersonalPropertyItem), go to the columns the item form and the property reports read
    /// (item_exclude, reason_for_exclusion), where those are still empty.
    /// </summary>
    public static class PersonalPropertyUpdateReason33001To4100
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(PersonalPropertyUpdateReason33001To4100));

        public static void UpdateItemListPersonalItemTo4100(Version version, IDbConnection connection, IDbTransaction transaction)
        {
            // The release list names the 4.100 database "4.1.0".
            if (!(version.Major == 4 && (version.Minor == 100 && version.Build < 0 || version.Minor == 1 && version.Build == 0)))
                return;
            log.InfoFormat("Start update personal property {0}", "3.300.1 -- 4.100");
            try
            {
                DataTable items = StepCommands.Select(connection, transaction,
                    "SELECT item_id, manproc_id, group_id, json, item_exclude FROM ItemList WHERE is_personal = @personal AND reason_for_exclusion IS NULL AND json LIKE @property",
                    "@personal", true, "@property", "%reasonForExcluded%");
                foreach (DataRow item in items.Rows)
                {
                    var json = JObject.Parse(item["json"].ToString());
                    string reason = (string)json["reasonForExcluded"];
                    bool excluded = json["isExcluded"]?.Type == JTokenType.Boolean ? (bool)json["isExcluded"] : !item.IsNull("item_exclude") && (bool)item["item_exclude"];
                    if (string.IsNullOrEmpty(reason) && !excluded)
                        continue;
                    StepCommands.Execute(connection, transaction,
                        "UPDATE ItemList SET reason_for_exclusion = @reason, item_exclude = @exclude WHERE item_id = @item_id AND manproc_id = @manproc_id AND group_id = @group_id",
                        "@reason", (object)reason ?? DBNull.Value, "@exclude", excluded,
                        "@item_id", item["item_id"], "@manproc_id", item["manproc_id"], "@group_id", item["group_id"]);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении причин исключения имущества гражданина", ex);
            }
        }
    }
}
