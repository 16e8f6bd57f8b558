using System;
using System.Collections;
using System.Reflection;

namespace App.Core2
{
    /// <summary>
    /// Exchange code and display title of an enum member: [EnumTitles("competitive_creditor", "Конкурсный кредитор")].
    /// </summary>
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public class EnumTitlesAttribute : Attribute
    {
        public EnumTitlesAttribute(string name, string title)
        {
            Name = name;
            Title = title;
        }

        public string Name { get; }

        public string Title { get; }
    }

    /// <summary>
    /// Reads the EnumTitles attributes of enum members: by value, by exchange code (name) or by title.
    /// A member without the attribute answers with its own name; a code or title that no member has
    /// gives -1.
    /// </summary>
    public static class EnumTitles
    {
        private static EnumTitlesAttribute Of(FieldInfo field)
        {
            return field?.GetCustomAttribute<EnumTitlesAttribute>();
        }

        private static FieldInfo FieldOf(Enum value)
        {
            return value.GetType().GetField(value.ToString());
        }

        private static FieldInfo[] Members(Type enumType)
        {
            return enumType.GetFields(BindingFlags.Public | BindingFlags.Static);
        }

        public static string GetName(Enum value)
        {
            return Of(FieldOf(value))?.Name ?? value.ToString();
        }

        public static string GetTitle(Enum value)
        {
            return Of(FieldOf(value))?.Title ?? value.ToString();
        }

        public static string GetDescription(Enum value)
        {
            return GetTitle(value);
        }

        /// <summary>Exchange code of the member of <paramref name="enumType"/> with the given value.</summary>
        public static string GetName(object value, Type enumType)
        {
            return GetName((Enum)Enum.ToObject(enumType, value));
        }

        public static IList GetNames(Type enumType)
        {
            ArrayList names = new ArrayList();
            foreach (FieldInfo field in Members(enumType))
            {
                names.Add(Of(field)?.Name ?? field.Name);
            }
            return names;
        }

        public static IList GetDescriptions(Type enumType)
        {
            ArrayList titles = new ArrayList();
            foreach (FieldInfo field in Members(enumType))
            {
                titles.Add(Of(field)?.Title ?? field.Name);
            }
            return titles;
        }

        public static int FindValueByName(Type enumType, string name)
        {
            foreach (FieldInfo field in Members(enumType))
            {
                if ((Of(field)?.Name ?? field.Name) == name)
                {
                    return Convert.ToInt32(field.GetValue(null));
                }
            }
            return -1;
        }

        public static int FindValueByDescription(Type enumType, string title)
        {
            foreach (FieldInfo field in Members(enumType))
            {
                if ((Of(field)?.Title ?? field.Name) == title)
                {
                    return Convert.ToInt32(field.GetValue(null));
                }
            }
            return -1;
        }

        public static string GetDescriptionByName(string name, Type enumType)
        {
            int value = FindValueByName(enumType, name);
            return value == -1 ? name : GetTitle((Enum)Enum.ToObject(enumType, value));
        }

        public static int Parse(Type enumType, string name)
        {
            return FindValueByName(enumType, name);
        }

        public static int ParseTitle(Type enumType, string title)
        {
            return FindValueByDescription(enumType, title);
        }
    }
}
