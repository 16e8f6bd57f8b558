/*
 * Maps an item's group GUID to a classification code string from EfrsbClassifier by checking it,
 * in turn, for equality with the GUIDs of SystemItemGroups members. The caller may pass the group
 * GUID directly, or leave it out so it is read from the item's group_id member. Several groups
 * share one code, and any group not matched earlier yields the Other code.
 */
using valvinia.retp.item_groups;



namespace valvinia.retp {
    public partial class КМ_для_торгов
    {
        /// <summary>
        /// item is read only when group_id is null, so a caller that already knows the group may
        /// pass any item. Both parameters are dynamic, so the comparisons below bind at run time.
        /// </summary>
        public static string код_класса_ефрсб(dynamic item, dynamic group_id = null)
        {
            if(group_id is null)
            {
                // item.group_id must hold a value convertible to System.Guid, because the explicit
                // cast turns it into a Guid before any comparison.
                var ig = item.group_id;
                group_id = (System.Guid)ig;
            }

            if(group_id == SystemItemGroups.DeptorsDebt.GetGuid())
            {
                return EfrsbClassifier.ShortTermDebtClaimRights.GetEfrsbCode();    
            }
            else if(group_id == SystemItemGroups.Buildings.GetGuid())
            {
                // Buildings, InsulatedSpace and Constructions all return this same
                // completed-buildings code.
                return EfrsbClassifier.CompletedBuildingsAndStructures.GetEfrsbCode();
            }
            else if(group_id == SystemItemGroups.LandPlot.GetGuid())
            {
                return EfrsbClassifier.LandPlots.GetEfrsbCode();
            }
            else if(group_id == SystemItemGroups.InsulatedSpace.GetGuid())
            {
                return EfrsbClassifier.CompletedBuildingsAndStructures.GetEfrsbCode();
            }
            else if(group_id == SystemItemGroups.Equipment.GetGuid())
            {
                return EfrsbClassifier.EquipmentMachineryToolsAndComponents.GetEfrsbCode();
            }
            else if(group_id == SystemItemGroups.IncomplConstr.GetGuid())
            {
                return EfrsbClassifier.UnfinishedConstruction.GetEfrsbCode();
            }
            else if(group_id == SystemItemGroups.IntangibleAssets.GetGuid())
            {
                return EfrsbClassifier.IntangibleAssets.GetEfrsbCode();
            }
            else if(group_id == SystemItemGroups.Constructions.GetGuid())
            {
                return EfrsbClassifier.CompletedBuildingsAndStructures.GetEfrsbCode();
            }
            else if(group_id == SystemItemGroups.Transport.GetGuid())
            {
                return EfrsbClassifier.TransportVehicles.GetEfrsbCode();
            }
            else if(group_id == SystemItemGroups.FinishedProduct.GetGuid()
                || group_id == SystemItemGroups.LongInvestments.GetGuid()
                || group_id == SystemItemGroups.ShortInvestments.GetGuid()
                || group_id == SystemItemGroups.IncomplProduct.GetGuid()
                || group_id == SystemItemGroups.OS.GetGuid()
                || group_id == SystemItemGroups.Others.GetGuid()
                || group_id == SystemItemGroups.ExtrafloatingOthers.GetGuid()
                || group_id == SystemItemGroups.FloatingOthers.GetGuid())
                {
                    // These listed groups get the general Other code rather than a specific
                    // category.
                    return EfrsbClassifier.Other.GetEfrsbCode();
                }

                // Reached by any GUID not matched above, such as a group absent from this chain,
                // and gives the same Other code as the listed groups.
                return EfrsbClassifier.Other.GetEfrsbCode();
        }

    }
}
