/*
 * Turns a NoticeKind into its EnumDescriptionAttribute text, or into its plain ToString name when
 * no field or attribute matches.
 */
using System.Reflection;

namespace App.Calendar2
{
    public static class EnumDescriptionExtensions
    {
        public static string GetDescription(this NoticeKind kind)
        {
            return kind.GetType().GetField(kind.ToString())?.GetCustomAttribute<EnumDescriptionAttribute>()?.Text ?? kind.ToString();
        }
    }
}
