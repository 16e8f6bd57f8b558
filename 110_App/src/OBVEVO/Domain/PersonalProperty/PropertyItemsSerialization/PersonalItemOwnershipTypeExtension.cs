using System.ComponentModel;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    public static class PersonalItemOwnershipTypeExtension
    {
        /// <summary>
        /// Вернет описание из DescriptionAttribute для элемента перечисления
        /// </summary>
        /// <param name="val">Элемент типа перечисления</param>
        /// <returns> Описание </returns>
        public static string GetDescriptionString(this PersonalItemOwnershipType val)
        {
            // Looks up the enum field by the name ToString returns. A value that is not a defined
            // member has no such field, so GetField returns null and the call throws.
            var attributes = (DescriptionAttribute[])val.GetType().
                GetField(val.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
            // A member without a Description attribute gives an empty string.
            return attributes.Length > 0 ? attributes[0].Description : string.Empty;
        }
    }
}
