/*
 * Reflection helpers for any enum: they find the LogInfoAttribute on the member field named by the
 * value and return its database value or visible name, or an empty string when the attribute is
 * absent.
 */
using System;
using System.Linq;

namespace OBVEVO.Domain.Logs
{
    public static class EnumExtension
    {
        /// <summary>
        /// A value matching no declared member, such as a combined flag, makes GetField return null
        /// and the next call throw.
        /// </summary>
        public static TAttribute GetAttribute<TAttribute>(this Enum val)
            where TAttribute : Attribute
        {
            return val
                .GetType()
                .GetField(val.ToString())
                .GetCustomAttributes(false)
                .OfType<TAttribute>()
                .SingleOrDefault();
        }

        public static string GetDatabaseValue(this Enum val)
        {
            var attribute = val.GetAttribute<LogInfoAttribute>();

            return attribute?.DatabaseValue ?? string.Empty;
        }

        public static string GetVisibleName(this Enum val)
        {
            var attribute = val.GetAttribute<LogInfoAttribute>();

            return attribute?.VisibleName ?? string.Empty;
        }
    }
}
