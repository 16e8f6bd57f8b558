/*
 * Turns an item's ItemInfo JSON into a typed object chosen by its group id. Each built-in group
 * from PersonalPropertyGroupsHelper maps to one item class, and any other id, such as a custom
 * group's, falls back to CustomItem. Create returns the result as BasePropertyItem, and
 * CreateForReport returns it as IReportable.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using System;
using System.Collections.Generic;

namespace GARTARO.PersonalProperty.Core
{
    public static class PropertyItemFactory
    {
        /// <summary>
        /// The map is built once, when the class is first used, from the group id values as they
        /// are at that moment.
        /// </summary>
        private static readonly Dictionary<Guid, Type> GroupTypeMap = new Dictionary<Guid, Type>
        {
            { PersonalPropertyGroupsHelper.IMMOVABLE_GROUP, typeof(ImmovableItem) },
            { PersonalPropertyGroupsHelper.MOVABLE_GROUP, typeof(MovableItem) },
            { PersonalPropertyGroupsHelper.ACCOUNTS_GROUP, typeof(AccountItem) },
            { PersonalPropertyGroupsHelper.SHARES_GROUP, typeof(SharesItem) },
            { PersonalPropertyGroupsHelper.OTHER_SECURITIES_GROUP, typeof(OtherSecuritiesItem) },
            { PersonalPropertyGroupsHelper.CASH_GROUP, typeof(ValueableItem) },
            { PersonalPropertyGroupsHelper.ACCOUNTS_RECEIVABLE_GROUP, typeof(DebtorsDebtItem) },
            { PersonalPropertyGroupsHelper.MEANS_GROUP, typeof(MeansItem) }
        };  

        /// <summary>
        /// JObject.Parse throws on invalid or non-object JSON before any type is chosen. The cast
        /// throws if the resulting object is not a BasePropertyItem.
        /// </summary>
        public static BasePropertyItem Create(string json, Guid groupId)
        {
            var jsonObj = JObject.Parse(json);
            if (!GroupTypeMap.TryGetValue(groupId, out var itemType))
            {
                return (BasePropertyItem)jsonObj.ToObject(typeof(CustomItem));
            }

            return (BasePropertyItem)jsonObj.ToObject(itemType);
        }

        /// <summary>
        /// Same lookup as Create, differing only in the cast to IReportable.
        /// </summary>
        public static IReportable CreateForReport(string json, Guid groupId)
        {
            var jsonObj = JObject.Parse(json);
            if (!GroupTypeMap.TryGetValue(groupId, out var itemType))
            {
                return (IReportable)jsonObj.ToObject(typeof(CustomItem));
            }

            return (IReportable)jsonObj.ToObject(itemType);
        }
    }
}
