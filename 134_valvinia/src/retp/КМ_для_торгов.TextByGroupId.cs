/*
 * Picks which text builder formats a lot item by comparing the given group id with the system
 * groups and handing the item to the matching helper of КМ_для_торгов. An id that matches none of
 * the listed system groups falls through to the user-group text.
 */
using System;
using System.Data;
using System.Data.Common;
using valvinia.retp.item_groups;

namespace valvinia.retp
{
    public partial class КМ_для_торгов
    {
        /// <summary>
        /// isShortDesc reaches only the building-group helper, and debtorAccountInfo reaches only
        /// the CashAssets helper. The other branches ignore both, so setting them for other groups
        /// changes nothing.
        /// </summary>
        public static string получить_текст_по_ид_группы(Guid groupId, dynamic item, bool isShortDesc = false, dynamic debtorAccountInfo = null)
        {
            // The first matching branch wins. IncomplConstr and ExtrafloatingOthers are tested
            // later but call the same name-year-quantity helper as this first set, so adding a
            // group to either list gives the same text.
            if (groupId == SystemItemGroups.OS.GetGuid() || groupId == SystemItemGroups.Transport.GetGuid() || groupId == SystemItemGroups.Equipment.GetGuid()
                || groupId == SystemItemGroups.Others.GetGuid() || groupId == SystemItemGroups.Resources.GetGuid() || groupId == SystemItemGroups.IncomplProduct.GetGuid()
                || groupId == SystemItemGroups.FinishedProduct.GetGuid() || groupId == SystemItemGroups.FloatingOthers.GetGuid() || groupId == SystemItemGroups.Movable.GetGuid())
                return получить_текст_наименования_года_количества(item);
            else if (groupId == SystemItemGroups.Buildings.GetGuid() || groupId == SystemItemGroups.Constructions.GetGuid() 
                || groupId == SystemItemGroups.LandPlot.GetGuid()
                || groupId == SystemItemGroups.InsulatedSpace.GetGuid() || groupId == SystemItemGroups.RealEstate.GetGuid())
                return получить_текст_данных_о_здании(item, isShortDesc);
            else if (groupId == SystemItemGroups.IntangibleAssets.GetGuid() || groupId == SystemItemGroups.LongInvestments.GetGuid() 
                || groupId == SystemItemGroups.ShortInvestments.GetGuid())
                return получить_текст_наименования(item);
            else if (groupId == SystemItemGroups.IncomplConstr.GetGuid()  || groupId == SystemItemGroups.ExtrafloatingOthers.GetGuid())
                return получить_текст_наименования_года_количества(item);
            else if (groupId == SystemItemGroups.NDS.GetGuid())
                return получить_текст_НДС(item);
            else if (groupId == SystemItemGroups.CashAssets.GetGuid())
                return получить_текст_денежных_активов(item, debtorAccountInfo);
            else if (groupId == SystemItemGroups.DeptorsDebt.GetGuid())
                return получить_текст_дебиторской_задолженности(item);
            else
                return получить_текст_пользовательской_группы(item);
        }

    }
}
