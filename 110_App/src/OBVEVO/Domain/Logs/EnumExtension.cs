/*
 * Reads a LogInfoAttribute from any enum value by reflection on the field named by its ToString().
 * GetDatabaseValue and GetVisibleName return the attribute's values, or an empty string when the
 * attribute is absent.
 */
using System;
using System.Linq;

namespace OBVEVO.Domain.Logs
{
    public static class EnumExtension
    {
        public static TAttribute GetAttribute<TAttribute>(this Enum val) where TAttribute : Attribute
        {
            return val.GetType().GetField(val.ToString()).GetCustomAttributes(false)
               .OfType<TAttribute>().SingleOrDefault();
        }

        public static string GetDatabaseValue(this Enum val)
        {
            return GetAttribute<LogInfoAttribute>(val)?.DatabaseValue ?? string.Empty;
        }

        public static string GetVisibleName(this Enum val)
        {
            return GetAttribute<LogInfoAttribute>(val)?.VisibleName ?? string.Empty;
        }
    }
}
