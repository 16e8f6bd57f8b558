namespace Dialogs2
{
    using System;
    using System.Collections.Generic;
    using Newtonsoft.Json;
    using Newtonsoft.Json.Linq;
    using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
    using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;

    public static class PropertyItemFactory
    {
        /// <summary>
        /// Словарь сериализации соотношения групп элементов описи и классов для них
        /// </summary>
        private static readonly Dictionary<System.Guid, Type> _typesDictionary = new Dictionary<Guid, Type>
        {
            { GroupIds.ImmovableGroupId, typeof(ImmovableItem) },
            { GroupIds.MovableGroupId, typeof(MovableItem) },
            { GroupIds.AccountGroupId, typeof(AccountItem) },
            { GroupIds.SharesGroupId, typeof(SharesItem) },
            { GroupIds.OtherSecuritiesGroupId, typeof(OtherSecuritiesItem) },
            { GroupIds.ValuableGroupId, typeof(ValueableItem) },
            { GroupIds.DebtorsDebtGroupId, typeof(DebtorsDebtItem) },
            { GroupIds.MeansGroupId, typeof(MeansItem) }
        };
        
        /// <summary>
        /// Выполняем десериализацию JSON Object Model
        /// </summary>
        /// <param name="jsonText">строка JSON для сериализации</param>
        /// <param name="group">группа, соответствующая строке</param>
        /// <returns>Объект класса BasePropertyItem</returns>
        public static BasePropertyItem DeserializeItem(string jsonText, Guid group)
        {
            // Throws on text that is not a JSON object. Unlike the extension helpers, nothing here
            // catches the error.
            JObject jsonObject = JObject.Parse(jsonText);

            Type type;
            
            // Any group not in the dictionary, including every custom group, is deserialized as
            // CustomItem.
            if (!_typesDictionary.TryGetValue(group, out type))
            {
                return jsonObject.ToObject<CustomItem>();
            }
            
            return (BasePropertyItem)jsonObject.ToObject(type);
        }
        
        /// <summary>
        /// Выполняем десериализацию JSON Object Model
        /// </summary>
        /// <param name="jsonText">строка JSON для сериализации</param>
        /// <param name="group">группа, соответствующая строке</param>
        /// <returns>Объект класса IReportable</returns>
        public static IReportable DeserializeReportable(string jsonText, Guid group)
        {
            JObject jsonObject = JObject.Parse(jsonText);

            Type type;
            
            // This falls back the same way as DeserializeItem, but returns the item through
            // IReportable.
            if (!_typesDictionary.TryGetValue(group, out type))
            {
                return (IReportable)jsonObject.ToObject(typeof(CustomItem));
            }
            
            return (IReportable)jsonObject.ToObject(type);
        }
    }
}
