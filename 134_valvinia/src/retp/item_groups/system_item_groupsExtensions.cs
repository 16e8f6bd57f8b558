/*
 * Two identical extensions read the EnumGuidAttribute on a member of SystemItemGroups or
 * SystemPersonalItemGroups through reflection and turn its text into a Guid. They return
 * Guid.Empty when the member has no attribute.
 */
using System;
using System.Reflection;

namespace valvinia.retp.item_groups
{
    public static class SystemItemGroupsExtensoins
    {
        public static System.Guid GetGuid(this SystemItemGroups group)
        {
            FieldInfo fi = group.GetType().GetField(group.ToString());
            EnumGuidAttribute[] attributes =
                (EnumGuidAttribute[])fi.GetCustomAttributes(typeof(EnumGuidAttribute), false);

            // new Guid(string) throws FormatException when the attribute text is not a valid GUID,
            // so a bad attribute fails at the call instead of returning Empty.
            if (attributes != null &&
                attributes.Length > 0)
                return new System.Guid(attributes[0].Guid);
            else
                return System.Guid.Empty;
        }
    }

    public static class SystemPersonalItemGroupsExtensoins
    {
        public static System.Guid GetGuid(this SystemPersonalItemGroups group)
        {
            FieldInfo fi = group.GetType().GetField(group.ToString());
            EnumGuidAttribute[] attributes =
                (EnumGuidAttribute[])fi.GetCustomAttributes(typeof(EnumGuidAttribute), false);

            if (attributes != null &&
                attributes.Length > 0)
                return new System.Guid(attributes[0].Guid);
            else
                return System.Guid.Empty;
        }
    }
}
