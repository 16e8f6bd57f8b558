using System;
using System.Data;
using log4net;
using Newtonsoft.Json.Linq;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.ItemList
{
    /// <summary>
    /// Update step to 3.300 of the citizen's property in ItemList (rows with is_personal, moved
    /// there from PersonalItem in 3.210 with their JSON): the values the JSON holds
    /// (PersonalPropertyItem's reportString, inventoryReport, methodImplementation, itemNumber,
    /// hasPinnedFile, ownedByMortgagee, isSalePaid, claimId) go to the columns of the same
    /// meaning that the lists and reports read, where those are still empty.
    /// </summary>
    public static class ItemList32901To3300
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(ItemList32901To3300));

        /// <summary>The columns and the JSON properties they are filled from.</summary>
        private static readonly string[,] Fields =
        {
            { "report_string", "reportString" }, { "inventory_report", "inventoryReport" },
            { "method_implementation", "methodImplementation" }, { "item_number", "itemNumber" },
            { "has_pinned_file", "hasPinnedFile" }, { "owned_by_mortgagee", "ownedByMortgagee" },
            { "is_sale_paid", "isSalePaid" }, { "claim_id", "claimId" }
        };

        public static void UpdateItemListTo3300(Version version, IDbConnection connection, IDbTransaction transaction)
        {
            if (!(version.Major == 3 && version.Minor == 300 && version.Build < 0))
                return;
            log.InfoFormat("Start update ItemList {0}", "3.290.1 -- 3.300");
            try
            {
                DataTable items = StepCommands.Select(connection, transaction,
                    "SELECT * FROM ItemList WHERE is_personal = @personal AND json IS NOT NULL", "@personal", true);
                for (int field = 0; field < Fields.GetLength(0); field++)
                {
                    string column = Fields[field, 0];
                    foreach (DataRow item in items.Rows)
                    {
                        JToken value = JObject.Parse(item["json"].ToString())[Fields[field, 1]];
                        if (!item.IsNull(column) && !(item[column] is string text && text.Length == 0) || value == null || value.Type == JTokenType.Null)
                            continue;
                        object converted = Convert(value, items.Columns[column].DataType);
                        if (converted == null)
                            continue;
                        StepCommands.Execute(connection, transaction,
                            "UPDATE ItemList SET " + column + " = @value WHERE item_id = @item_id AND manproc_id = @manproc_id AND group_id = @group_id",
                            "@value", converted, "@item_id", item["item_id"], "@manproc_id", item["manproc_id"], "@group_id", item["group_id"]);
                    }
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении имущества гражданина", ex);
            }
        }

        /// <summary>The JSON value as the column's type, or null when it is not one.</summary>
        private static object Convert(JToken value, Type type)
        {
            try
            {
                if (type == typeof(Guid))
                    return Guid.TryParse(value.ToString(), out Guid id) && id != Guid.Empty ? (object)id : null;
                return value.ToObject(type);
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
