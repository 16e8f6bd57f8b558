/*
 * Maps a property item to an EFRSB classifier code string by comparing its group id with the
 * system item group GUIDs in a fixed order. The caller may pass the group id; otherwise it is read
 * from the item. For immovable property only, the item's json payload, given either as a string or
 * as a parsed dictionary, supplies a "type" key that picks the land, residential or
 * completed-building code. A group id that matches none of the checks falls back to the Other
 * code.
 */
using System;
using System.Collections.Generic;

namespace valvinia.retp
{
#region [.gartaro_itemрклассы.]
#region [.ИГ_для_торгов.]
public static partial class ИГ_для_торгов
{
#region [.код_класса_ефрсб().]
    /// <summary>
    /// Возвращает код класса ЕФРСБ для указанного объекта имущества.
    /// </summary>
    public static string код_класса_ефрсб(dynamic item, dynamic group_id = null)
    {
        // Only a missing argument triggers the read from the item, and the explicit cast means the
        // item's group_id must hold a Guid.
        if (group_id == null) group_id = (Guid)item.group_id;
        // Starting from an empty dictionary lets the later ContainsKey lookup run safely when the
        // item has no json.
        var js = new Dictionary<string, dynamic> { };
        if (item.json != null)
        {
            // A string payload is deserialized here. Any other non-null payload is assigned
            // directly, so it must already be a string-keyed dictionary.
            if (item.json is string)
            {
                js = serializer.Deserialize<Dictionary<string, dynamic>>(item.json);
            }
            else
            {
                js = item.json;
            }

        }

        if (group_id == item_groups.SystemPersonalItemGroupsExtensoins.GetGuid(item_groups.SystemPersonalItemGroups.ImmovableProperty))
        {
            // Starting from a plain object means a missing "type" key falls through to the
            // non-string branch and yields the completed-buildings code.
            dynamic type = new object();
            if (js.ContainsKey("type"))
            {
                js.TryGetValue("type", out type);

            }
            // Only string values are matched. A numeric 0 is not a string, so it yields the
            // completed-buildings code, while the string "0" yields the land-plots code.
            if (type is string)
            {
                string typer =  type.ToString();
                // "0" gives land plots and "1" or "2" give residential buildings. Every other
                // string, including "3" and "4", gives completed buildings and structures.
                if (typer == "0")
                {
                    return item_groups.CodeAndDescriptionExtensisons.GetEfrsbCode(item_groups.EfrsbClassifier.LandPlots);
                }
                else if (typer == "1")
                {
                    return item_groups.CodeAndDescriptionExtensisons.GetEfrsbCode(item_groups.EfrsbClassifier.ResidentialBuildings);
                }
                else if (typer == "2")
                {
                    return item_groups.CodeAndDescriptionExtensisons.GetEfrsbCode(item_groups.EfrsbClassifier.ResidentialBuildings);
                }
                else if (typer == "3" || typer == "4")
                {
                    return item_groups.CodeAndDescriptionExtensisons.GetEfrsbCode(item_groups.EfrsbClassifier.CompletedBuildingsAndStructures);
                }
                else
                {
                    return item_groups.CodeAndDescriptionExtensisons.GetEfrsbCode(item_groups.EfrsbClassifier.CompletedBuildingsAndStructures);
                }
            }
            else
            {
                return item_groups.CodeAndDescriptionExtensisons.GetEfrsbCode(item_groups.EfrsbClassifier.CompletedBuildingsAndStructures);
            }
            
        }

        if (group_id == item_groups.SystemPersonalItemGroupsExtensoins.GetGuid(item_groups.SystemPersonalItemGroups.MovableProperty))
        {
            return item_groups.CodeAndDescriptionExtensisons.GetEfrsbCode(item_groups.EfrsbClassifier.TransportVehicles);
        }

        // Shares and other securities both map to the same Securities code.
        if (group_id == item_groups.SystemPersonalItemGroupsExtensoins.GetGuid(item_groups.SystemPersonalItemGroups.Shares)
             || group_id == item_groups.SystemPersonalItemGroupsExtensoins.GetGuid(item_groups.SystemPersonalItemGroups.OtherSecurities))
        {
            return item_groups.CodeAndDescriptionExtensisons.GetEfrsbCode(item_groups.EfrsbClassifier.Securities);
        }
        if (group_id == item_groups.SystemPersonalItemGroupsExtensoins.GetGuid(item_groups.SystemPersonalItemGroups.ValuableProperty))
        {
            return item_groups.CodeAndDescriptionExtensisons.GetEfrsbCode(item_groups.EfrsbClassifier.Other);
        }
        if (group_id == item_groups.SystemPersonalItemGroupsExtensoins.GetGuid(item_groups.SystemPersonalItemGroups.Receivables))
        {
            return item_groups.CodeAndDescriptionExtensisons.GetEfrsbCode(item_groups.EfrsbClassifier.ShortTermDebtClaimRights);
        }
        if (group_id == item_groups.SystemPersonalItemGroupsExtensoins.GetGuid(item_groups.SystemPersonalItemGroups.MeansOfIndividualization))
        {
            return item_groups.CodeAndDescriptionExtensisons.GetEfrsbCode(item_groups.EfrsbClassifier.IntangibleAssets);
        }

        // Any group id that none of the checks above matched, including an unknown GUID, ends here
        // with the Other code.
        return item_groups.CodeAndDescriptionExtensisons.GetEfrsbCode(item_groups.EfrsbClassifier.Other);
    }
    #endregion
}
#endregion
#endregion
}
