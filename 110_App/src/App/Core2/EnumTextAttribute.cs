/*
 * Maps enum values to display text through reflection. GetDescriptionOf reads this class's own
 * attribute from the member named for the value. The other methods use
 * System.ComponentModel.DescriptionAttribute instead, so the two kinds of text are looked up
 * independently. GetDescriptions and FindValueByDescription both follow the field order that
 * GetFields returns.
 */
using System;
using System.Reflection;

namespace App.Core2
{
    [AttributeUsage(AttributeTargets.All)]
    public class EnumTextAttribute : System.Attribute
    {
        private string text;
        public EnumTextAttribute(string text)
        {
            this.text = text;
        }

        public static string GetDescriptionOf(object value)
        {
            // The value must be an enum whose number is a named member; otherwise Enum.GetName
            // returns null and GetMember throws ArgumentNullException.
            MemberInfo[] members = value.GetType().GetMember(Enum.GetName(value.GetType(), value));
            if (members.Length != 0) {
                object[] attributes = members[0].GetCustomAttributes(typeof(EnumTextAttribute), true);
                if (attributes.Length != 0) {
                    return ((EnumTextAttribute)attributes[0]).text;
                }
            }
            // Members without an EnumTextAttribute give an empty string.
            return string.Empty;
        }

        public static string GetDescription(Enum value)
        {
            System.ComponentModel.DescriptionAttribute[] attributes = (System.ComponentModel.DescriptionAttribute[])
                value.GetType().GetField(value.ToString()).GetCustomAttributes(typeof(System.ComponentModel.DescriptionAttribute), false);
            if (attributes.Length == 0) {
                return value.ToString();
            }
            return attributes[0].Description;
        }

        public static System.Collections.IList GetDescriptions(Type enumType)
        {
            // GetFields also returns the enum's instance value field, which has no
            // DescriptionAttribute and is skipped. Members without a description are skipped too,
            // so list positions need not match enum values.
            FieldInfo[] fields = enumType.GetFields();
            System.Collections.ArrayList descriptions = new System.Collections.ArrayList();
            foreach (FieldInfo field in fields) {
                System.ComponentModel.DescriptionAttribute[] attributes = (System.ComponentModel.DescriptionAttribute[])
                    field.GetCustomAttributes(typeof(System.ComponentModel.DescriptionAttribute), false);
                if (attributes.Length != 0) {
                    descriptions.Add(attributes[0].Description);
                }
            }
            return descriptions;
        }

        public static object FindValueByDescription(Type enumType, string description)
        {
            FieldInfo[] fields = enumType.GetFields();
            foreach (FieldInfo field in fields) {
                System.ComponentModel.DescriptionAttribute[] attributes = (System.ComponentModel.DescriptionAttribute[])
                    field.GetCustomAttributes(typeof(System.ComponentModel.DescriptionAttribute), false);
                if ((attributes.Length != 0) && (attributes[0].Description == description)) {
                    // Reads the value from the matching static field itself, so declaration
                    // order does not matter.
                    return field.GetValue(null);
                }
            }
            // No match gives a boxed int -1 rather than a value of enumType, so callers must check
            // the result before casting it.
            return -1;
        }
    }
}
